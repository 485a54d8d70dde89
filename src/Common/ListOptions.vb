'
' List options and pager
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' List option
    '
    Class cListOption
        Public Name As String
        ''' <summary>
        ''' Side used by Render: True puts the option under "left", False under "right".
        ''' </summary>
        Public OnLeft As Boolean
        Public CssStyle As String = ""
        Public Visible As Boolean = True
        Public Body As String = ""

        Public Sub New(ByVal sName As String)
            Name = sName
        End Sub
    End Class

    '
    ' List options
    '
    Class cListOptions
        ''' <summary>
        ''' Render order is the order of Add calls; names are not checked for duplicates, so GetItem
        ''' returns the first option with that name.
        ''' </summary>
        Public Items As New ArrayList
        Public Tag As String = "td" ' Element of each option
        Public Separator As String = "" ' Written between options

        ' Add an option
        Public Function Add(ByVal name As String) As cListOption
            Dim oListOpt As New cListOption(name)
            Items.Add(oListOpt)
            Return oListOpt
        End Function

        ' Find an option by name
        Public Function GetItem(ByVal name As String) As cListOption
            For Each oListOpt As cListOption In Items
                If oListOpt.Name = name Then Return oListOpt
            Next
            Return Nothing
        End Function

        ' Reset the option bodies
        Public Sub LoadDefault()
            ' Only Body is cleared; Visible and CssStyle stay as they were.
            For Each oListOpt As cListOption In Items
                oListOpt.Body = ""
            Next
        End Sub

        ' Hide all options
        Public Sub HideAllOptions()
            For Each oListOpt As cListOption In Items
                oListOpt.Visible = False
            Next
        End Sub

        ' Render the visible options of one side ("left", "right", or "" for both); a header
        ' writes empty cells, so that header and body cells line up
        Public Sub Render(ByVal part As String, Optional ByVal pos As String = "")
            Dim arWrk As New System.Collections.Generic.List(Of String)
            For Each oListOpt As cListOption In Items
                ' With pos "" both sides render; otherwise OnLeft must equal (pos = "left"), so
                ' any pos other than "left" selects the options with OnLeft False.
                If oListOpt.Visible AndAlso (pos = "" OrElse oListOpt.OnLeft = (pos = "left")) Then
                    ' The header gives each visible option a "&nbsp;" cell, so header and body
                    ' rows have the same cells in the same order.
                    Dim sBody As String = IIf(part = "header", "&nbsp;", oListOpt.Body)
                    Dim sStyle As String = IIf(oListOpt.CssStyle <> "", " style=""" & oListOpt.CssStyle & """", "")
                    arWrk.Add("<" & Tag & sStyle & ">" & sBody & "</" & Tag & ">")
                End If
            Next
            ' With no visible option an empty string is written.
            ew_Write(String.Join(Separator, arWrk))
        End Sub
    End Class

    '
    ' Pager button
    '
    Class cPagerItem
        ''' <summary>
        ''' 1-based record number the button leads to.
        ''' </summary>
        Public Start As Integer
        Public Enabled As Boolean

        Public Sub New(ByVal iStart As Integer, ByVal bEnabled As Boolean)
            Start = iStart
            Enabled = bEnabled
        End Sub
    End Class

    '
    ' Previous/next pager
    '
    Class cPrevNextPager
        Public FirstButton As cPagerItem
        Public PrevButton As cPagerItem
        Public NextButton As cPagerItem
        Public LastButton As cPagerItem
        Public RecordCount As Integer
        Public FromIndex As Integer
        Public ToIndex As Integer
        Public CurrentPage As Integer = 1
        Public PageCount As Integer = 1

        Public Sub New(ByVal StartRec As Integer, ByVal DisplayRecs As Integer, ByVal TotalRecs As Integer)
            RecordCount = TotalRecs
            FromIndex = StartRec
            ' Clipped to the total, e.g. StartRec 21, DisplayRecs 10, TotalRecs 25 gives ToIndex
            ' 25.
            ToIndex = Math.Min(StartRec + DisplayRecs - 1, TotalRecs)
            ' A page size of 0 (an empty list shown whole) is one page.
            If DisplayRecs > 0 Then
                ' With StartRec 21 and DisplayRecs 10: (20 \ 10) + 1 = page 3.
                CurrentPage = (StartRec - 1) \ DisplayRecs + 1
                ' Integer ceiling: 25 records at 10 a page give (25 + 9) \ 10 = 3 pages; 0 records
                ' give 0.
                PageCount = (TotalRecs + DisplayRecs - 1) \ DisplayRecs
            End If
            ' First record of the last page: (3 - 1) * 10 + 1 = 21; with 0 pages or a page size of
            ' 0 it is 1.
            Dim iLastStart As Integer = Math.Max(PageCount - 1, 0) * DisplayRecs + 1
            FirstButton = New cPagerItem(1, StartRec > 1)
            ' Goes back one page but not below record 1: from 21 it is 11, from 5 it is 1.
            PrevButton = New cPagerItem(Math.Max(StartRec - DisplayRecs, 1), StartRec > 1)
            ' From 21 with 25 records, Next points to 31 and is disabled because 31 > 25.
            NextButton = New cPagerItem(StartRec + DisplayRecs, StartRec + DisplayRecs <= TotalRecs)
            ' On the last page (StartRec 21 = iLastStart) Last is disabled.
            LastButton = New cPagerItem(iLastStart, StartRec < iLastStart)
        End Sub
    End Class

End Class
