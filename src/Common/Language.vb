'
' Language phrases
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Language object: phrases from App_Data/phrases.txt, one "id=phrase" a line
    '
    Class cLanguage
        ''' <summary>
        ''' Shared by every instance in the process and filled only once, by the first constructor
        ''' that finds it Nothing; later constructors reuse it and never reread the file.
        ''' </summary>
        Private Shared m_Phrases As System.Collections.Generic.Dictionary(Of String, String)

        Public Sub New(ByVal APage As AspNetMakerPage)
            If m_Phrases Is Nothing Then
                Dim dict As New System.Collections.Generic.Dictionary(Of String, String)
                Dim sFile As String = System.Web.HttpContext.Current.Server.MapPath("~/App_Data/phrases.txt")
                For Each sLine As String In System.IO.File.ReadAllLines(sFile, System.Text.Encoding.UTF8)
                    Dim i As Integer = sLine.IndexOf("=")
                    ' Lines without "=" or starting with it are skipped, and only the first "="
                    ' splits, so "a=b=c" gives id "a" and phrase "b=c"; a repeated id keeps its
                    ' last phrase.
                    If i > 0 Then dict(sLine.Substring(0, i)) = sLine.Substring(i + 1)
                Next
                m_Phrases = dict
            End If
        End Sub

        ' Phrase by id
        Public Function Phrase(ByVal id As String) As String
            Dim sPhrase As String = ""
            ' When the id is missing, TryGetValue sets sPhrase to Nothing, so Nothing is returned
            ' rather than "".
            m_Phrases.TryGetValue(id, sPhrase)
            Return sPhrase
        End Function
    End Class

End Class
