' Builds and renders an ASP.NET list page for the UserLevelPermissions table inside the "Content"
' region of masterpage.master. The first instance stores the page's string resource and file
' dependencies in shared fields, and FrameworkInitialize hands them to each new page before
' building the control tree. The tree holds one content template whose render delegate,
' __RenderContent, writes all of the region's HTML straight to the writer. Rendering loads the
' recordset first, then writes a title, an upper pager panel, a table with one header row and one
' row per record on the current page, and a mirrored lower pager panel. The recordset is closed
' after the rows and before the lower panel, so the lower panel works only from counts and the
' pager object.
Imports System.Web
Imports System.Web.UI

Namespace ASP

    ''' <summary>
    ''' Page type for ~/Admin/UserLevelPermissionslist.aspx, derived from the global
    ''' UserLevelPermissionslist type. The rendering code reads the unqualified members
    ''' UserLevelPermissions, UserLevelPermissions_list, Security and Language, which must be
    ''' reachable from that base type or from imports.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class UserLevelPermissionslist
        Inherits Global.UserLevelPermissionslist

        ''' <summary>
        ''' Set to True once the shared resource and dependency fields have been filled, so later
        ''' constructions skip that work.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Holds the page's string resource from ReadStringResource. FrameworkInitialize points
        ''' each instance at it, and __RenderContent reads segments from it by offset and length.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped form of the six dependency paths built in the constructor. FrameworkInitialize
        ''' adds it to every instance.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            ' The virtual path is set on every construction, before the shared check. This keeps
            ' each instance tied to its .aspx path even after the shared fields are filled.
            Me.AppRelativeVirtualPath = "~/Admin/UserLevelPermissionslist.aspx"
            ' Only the first instance to get here fills the shared fields. All later instances
            ' reuse the stored resource and dependency set.
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' In VB, New String(5) {} gives an upper bound of 5, so the array has six slots,
                ' indices 0 through 5, one for each path assigned below.
                Dim dependencies As String() = New String(5) {}
                ' The dependencies are the page itself, the menu user control, the master page,
                ' and the code files behind each of them.
                dependencies(0) = "~/Admin/UserLevelPermissionslist.aspx"
                dependencies(1) = "~/Admin/ewmenu.ascx"
                dependencies(2) = "~/Admin/ewmenu.ascx.vb"
                dependencies(3) = "~/Admin/masterpage.master"
                dependencies(4) = "~/Admin/masterpage.master.vb"
                dependencies(5) = "~/Admin/UserLevelPermissionslist.aspx.vb"
                ' The wrapped result, not the raw array, is what FrameworkInitialize later passes
                ' to AddWrappedFileDependencies.
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is in seconds and is set on every construction, not only the first.
            ' This gives the request a very long time limit when rendering large lists.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Callback for the content template registered in __BuildControlTree. It gives the
        ''' template container a render delegate instead of child controls, so the container's
        ''' output comes from __RenderContent.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub __BuildControlContent(__ctrl As Control)
            ' Once the delegate is set, the container draws itself by calling __RenderContent with
            ' the active writer.
            __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderContent))
        End Sub

        ''' <summary>
        ''' Writes the whole content region in order: optional script, title, upper panel, data
        ''' table, lower panel, footer. Paging state flows through UserLevelPermissions_list.
        ''' StartRec, DisplayRecs and TotalRecs are fixed before any pager is built, StopRec is
        ''' computed just before the rows, and RecCnt and RowCnt advance as rows are read and
        ''' written. Export and CurrentAction decide which parts appear.
        ''' </summary>
        Private Sub __RenderContent(__w As HtmlTextWriter, parameterContainer As Control)
            __w.Write(vbCrLf)
            ' The script block is written only when Export is empty, meaning a normal browser view
            ' and not an export. Two segments of the stored string resource surround the literal
            ' line that sets ValidateRequired.
            If AspNetMaker9_Travel_System_Centralized.ew_Empty(UserLevelPermissions.Export) Then
                ' Writes one slice of the shared string resource, chosen by start offset and
                ' length. The final True is passed as-is to WriteUTF8ResourceString.
                Me.WriteUTF8ResourceString(__w, 16863, 607, True)
                __w.Write(vbCrLf & "UserLevelPermissions_list.ValidateRequired = true; // uses JavaScript validation" & vbCrLf)
                Me.WriteUTF8ResourceString(__w, 17470, 444, True)
            End If
            If Not AspNetMaker9_Travel_System_Centralized.ew_Empty(UserLevelPermissions.Export) AndAlso UserLevelPermissions.Export = "print" Then
            End If
            ' The recordset must be loaded here, before any HTML that depends on TotalRecs. The
            ' pager, the table and the row loop all read the counts and the reader that this call
            ' prepares.
            UserLevelPermissions_list.Recordset = UserLevelPermissions_list.LoadRecordset()
            ' Paging counts from 1. SetUpStartRec on the next lines may move StartRec to the
            ' requested page.
            UserLevelPermissions_list.StartRec = 1
            ' A non-positive page size means "show everything". For example, DisplayRecs 0 with
            ' TotalRecs 37 becomes 37, which gives a single page.
            If UserLevelPermissions_list.DisplayRecs <= 0 Then UserLevelPermissions_list.DisplayRecs = UserLevelPermissions_list.TotalRecs
            ' SetUpStartRec is skipped only when ExportAll is set and an export is in progress. In
            ' that case every record is written from the start.
            If Not UserLevelPermissions.ExportAll OrElse Not AspNetMaker9_Travel_System_Centralized.ew_NotEmpty(UserLevelPermissions.Export) Then UserLevelPermissions_list.SetUpStartRec()
            __w.Write(vbCrLf & "<p class=""aspnetmaker ewTitle"" style=""white-space: nowrap;"">")
            __w.Write(Language.Phrase("TblTypeTABLE"))
            __w.Write(UserLevelPermissions.TableCaption)
            __w.Write(vbCrLf & "&nbsp;&nbsp;")
            ' The export links are rendered through ExportOptions itself, not through __w, between
            ' the title text and the closing paragraph tag.
            UserLevelPermissions_list.ExportOptions.Render("body")
            __w.Write(vbCrLf & "</p>" & vbCrLf)
            UserLevelPermissions_list.ShowPageHeader()
            UserLevelPermissions_list.ShowMessage()
            ' Opens the outer grid table. Its closing tags are written near the end of this
            ' method, after the lower panel.
            __w.Write(vbCrLf & "<br />" & vbCrLf & "<table cellspacing=""0"" class=""ewGrid""><tr><td class=""ewGridContent"">" & vbCrLf)
            ' The upper panel, with its pager, page-size selector and Add link, exists only in
            ' normal view and never in exports.
            If AspNetMaker9_Travel_System_Centralized.ew_Empty(UserLevelPermissions.Export) Then
                __w.Write(vbCrLf & "<div class=""ewGridUpperPanel"">" & vbCrLf)
                ' The pager form is left out during grid add and grid edit. Those actions do not
                ' page.
                If UserLevelPermissions.CurrentAction <> "gridadd" AndAlso UserLevelPermissions.CurrentAction <> "gridedit" Then
                    __w.Write(vbCrLf & "<form name=""ewpagerform"" id=""ewpagerform"" class=""ewForm"">" & vbCrLf & "<table border=""0"" cellspacing=""0"" cellpadding=""0"" class=""ewPager"">" & vbCrLf & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & "<td>" & vbCrLf)
                    ' The pager is built lazily from the three counts fixed above. The lower panel
                    ' checks for Nothing again, so it reuses this same instance rather than
                    ' building a second one.
                    If UserLevelPermissions_list.Pager Is Nothing Then UserLevelPermissions_list.Pager = New AspNetMaker9_Travel_System_Centralized.cPrevNextPager(UserLevelPermissions_list.StartRec, UserLevelPermissions_list.DisplayRecs, UserLevelPermissions_list.TotalRecs)
                    ' With records, the panel writes navigation buttons and position text. With
                    ' none, it writes a message chosen by permission and by search state.
                    If UserLevelPermissions_list.Pager.RecordCount > 0 Then
                        __w.Write(vbCrLf & vbTab & "<table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td><span class=""aspnetmaker"">")
                        __w.Write(Language.Phrase("Page"))
                        __w.Write("&nbsp;</span></td>" & vbCrLf & "<!--first page button-->" & vbCrLf & vbTab)
                        ' Each navigation button is a link only when the pager enables it.
                        ' Otherwise a greyed image is written with the same alt text. The href is
                        ' PageUrl followed directly by "start=" and the button's Start value, so
                        ' PageUrl must already end in a query separator.
                        If UserLevelPermissions_list.Pager.FirstButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(UserLevelPermissions_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(UserLevelPermissions_list.Pager.FirstButton.Start)
                            __w.Write("""><img src=""aspximages/first.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerFirst"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/firstdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerFirst"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        __w.Write(vbCrLf & "<!--previous page button-->" & vbCrLf & vbTab)
                        ' The previous button follows the same enabled-link or disabled-image
                        ' rule, using PrevButton.Start as the target record.
                        If UserLevelPermissions_list.Pager.PrevButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(UserLevelPermissions_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(UserLevelPermissions_list.Pager.PrevButton.Start)
                            __w.Write("""><img src=""aspximages/prev.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerPrevious"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/prevdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerPrevious"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        ' A text box named by ew_PageNoName shows the current page number, so the
                        ' user can type a page to jump to.
                        __w.Write(vbCrLf & "<!--current page number-->" & vbCrLf & vbTab & "<td><input type=""text"" name=""")
                        __w.Write(ew_PageNoName)
                        __w.Write(""" id=""")
                        __w.Write(ew_PageNoName)
                        __w.Write(""" value=""")
                        __w.Write(UserLevelPermissions_list.Pager.CurrentPage)
                        __w.Write(""" size=""4"" /></td>" & vbCrLf & "<!--next page button-->" & vbCrLf & vbTab)
                        ' The next button follows the same rule, using NextButton.Start.
                        If UserLevelPermissions_list.Pager.NextButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(UserLevelPermissions_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(UserLevelPermissions_list.Pager.NextButton.Start)
                            __w.Write("""><img src=""aspximages/next.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerNext"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/nextdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerNext"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        __w.Write(vbCrLf & "<!--last page button-->" & vbCrLf & vbTab)
                        ' The last button follows the same rule, using LastButton.Start.
                        If UserLevelPermissions_list.Pager.LastButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(UserLevelPermissions_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(UserLevelPermissions_list.Pager.LastButton.Start)
                            __w.Write("""><img src=""aspximages/last.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerLast"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbTab & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/lastdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerLast"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        __w.Write(vbCrLf & vbTab & "<td><span class=""aspnetmaker"">&nbsp;")
                        __w.Write(Language.Phrase("Of"))
                        __w.Write("&nbsp;")
                        ' "Of N" shows the total page count from the pager.
                        __w.Write(UserLevelPermissions_list.Pager.PageCount)
                        __w.Write("</span></td>" & vbCrLf & vbTab & "</tr></table>" & vbCrLf & vbTab & "</td>" & vbTab & vbCrLf & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & "<td>" & vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                        __w.Write(Language.Phrase("Record"))
                        __w.Write("&nbsp;")
                        ' Writes "Record From To To Of Count". For example, page 3 at 20 per page
                        ' with 55 records would read from the pager's FromIndex 41, ToIndex 55 and
                        ' RecordCount 55.
                        __w.Write(UserLevelPermissions_list.Pager.FromIndex)
                        __w.Write("&nbsp;")
                        __w.Write(Language.Phrase("To"))
                        __w.Write("&nbsp;")
                        __w.Write(UserLevelPermissions_list.Pager.ToIndex)
                        __w.Write("&nbsp;")
                        __w.Write(Language.Phrase("Of"))
                        __w.Write("&nbsp;")
                        __w.Write(UserLevelPermissions_list.Pager.RecordCount)
                        __w.Write("</span>" & vbCrLf)
                    Else
                        ' A user without list permission sees NoPermission instead of a no-records
                        ' notice.
                        If Security.CanList Then
                            ' When SearchWhere equals this exact marker string, the user is asked
                            ' for search criteria. Any other empty result shows NoRecord.
                            If UserLevelPermissions_list.SearchWhere = "0=101" Then
                                __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                                __w.Write(Language.Phrase("EnterSearchCriteria"))
                                __w.Write("</span>" & vbCrLf & vbTab)
                            Else
                                __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                                __w.Write(Language.Phrase("NoRecord"))
                                __w.Write("</span>" & vbCrLf & vbTab)
                            End If
                        Else
                            __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                            __w.Write(Language.Phrase("NoPermission"))
                            __w.Write("</span>" & vbCrLf & vbTab)
                        End If
                    End If
                    __w.Write(vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                    ' The page-size selector appears only when there is at least one record.
                    ' Changing it submits ewpagerform at once.
                    If UserLevelPermissions_list.TotalRecs > 0 Then
                        __w.Write(vbCrLf & vbTab & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & vbTab & "<td><table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td>")
                        __w.Write(Language.Phrase("RecordsPerPage"))
                        ' The hidden field t carries the table name with the page-size choice.
                        __w.Write("&nbsp;</td><td>" & vbCrLf & "<input type=""hidden"" id=""t"" name=""t"" value=""UserLevelPermissions"" />" & vbCrLf & "<select name=""")
                        __w.Write(ew_RecPerPage)
                        __w.Write(""" id=""")
                        __w.Write(ew_RecPerPage)
                        __w.Write(""" onchange=""this.form.submit();"" class=""aspnetmaker"">" & vbCrLf & "<option value=""20""")
                        ' Only 20, 50 and 100 can be marked selected. If DisplayRecs is any other
                        ' value, such as 37 after the "show all" rule above, no option is marked
                        ' and the browser shows the first option, 20.
                        If UserLevelPermissions_list.DisplayRecs = 20 Then __w.Write(" selected=""selected""")
                        __w.Write(">20</option>" & vbCrLf & "<option value=""50""")
                        If UserLevelPermissions_list.DisplayRecs = 50 Then __w.Write(" selected=""selected""")
                        __w.Write(">50</option>" & vbCrLf & "<option value=""100""")
                        If UserLevelPermissions_list.DisplayRecs = 100 Then __w.Write(" selected=""selected""")
                        __w.Write(">100</option>" & vbCrLf & "</select></td></tr></table>" & vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                    End If
                    __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf & "</table>" & vbCrLf & "</form>" & vbCrLf)
                End If
                __w.Write(vbCrLf & "<div class=""aspnetmaker"">" & vbCrLf)
                ' The Add link appears only when Security allows adding. Its target is AddUrl.
                If Security.CanAdd Then
                    __w.Write(vbCrLf & "<a class=""ewGridLink"" href=""")
                    __w.Write(UserLevelPermissions_list.AddUrl)
                    __w.Write(""">")
                    __w.Write(Language.Phrase("AddLink"))
                    __w.Write("</a>&nbsp;&nbsp;" & vbCrLf)
                End If
                __w.Write(vbCrLf & "</div>" & vbCrLf & "</div>" & vbCrLf)
            End If
            ' The data grid sits in its own post form, separate from the pager form, with the same
            ' hidden t field.
            __w.Write(vbCrLf & "<form name=""fUserLevelPermissionslist"" id=""fUserLevelPermissionslist"" class=""ewForm"" method=""post"">" & vbCrLf & "<input type=""hidden"" name=""t"" id=""t"" value=""UserLevelPermissions"" />" & vbCrLf & "<div id=""gmp_UserLevelPermissions"" class=""ewGridMiddlePanel"">" & vbCrLf)
            ' The table, header and rows are written only when TotalRecs is positive. With zero
            ' records only the empty form and panel wrappers are written.
            If UserLevelPermissions_list.TotalRecs > 0 Then
                ' The data-row* attributes name the CSS classes for highlighted, selected and
                ' edited rows, which the client script presumably applies.
                __w.Write(vbCrLf & "<table cellspacing=""0"" data-rowhighlightclass=""ewTableHighlightRow"" data-rowselectclass=""ewTableSelectRow"" data-roweditclass=""ewTableEditRow"" class=""ewTable ewTableSeparate"">" & vbCrLf)
                ' TableCustomInnerHtml is written as-is inside the table, before the header.
                __w.Write(UserLevelPermissions.TableCustomInnerHtml)
                __w.Write(vbCrLf & "<thead><!-- Table header -->" & vbCrLf & vbTab & "<tr class=""ewTableHeader"">" & vbCrLf)
                ' List options are prepared before the header so that the left and right option
                ' cells line up with the column headers.
                UserLevelPermissions_list.RenderListOptions()
                UserLevelPermissions_list.ListOptions.Render("header", "left")
                ' Each visible column gets a header cell. If SortUrl is empty it is plain text.
                ' Otherwise clicking calls ew_Sort with that URL, and an up or down arrow is shown
                ' when the field's Sort is exactly "ASC" or "DESC". Any other Sort value shows no
                ' arrow.
                If UserLevelPermissions.UserLevelID.Visible Then
                    If UserLevelPermissions.SortUrl(UserLevelPermissions.UserLevelID) = "" Then
                        __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                        __w.Write(UserLevelPermissions.UserLevelID.FldCaption)
                        __w.Write("</td>" & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                        __w.Write(UserLevelPermissions.SortUrl(UserLevelPermissions.UserLevelID))
                        __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                        __w.Write(UserLevelPermissions.UserLevelID.FldCaption)
                        __w.Write("</td><td style=""width: 10px;"">")
                        If UserLevelPermissions.UserLevelID.Sort = "ASC" Then
                            __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                        ElseIf UserLevelPermissions.UserLevelID.Sort = "DESC" Then
                            __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                        End If
                        __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                    End If
                End If
                ' The zTableName column header follows the same plain-or-sortable rule as
                ' UserLevelID.
                If UserLevelPermissions.zTableName.Visible Then
                    If UserLevelPermissions.SortUrl(UserLevelPermissions.zTableName) = "" Then
                        __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                        __w.Write(UserLevelPermissions.zTableName.FldCaption)
                        __w.Write("</td>" & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                        __w.Write(UserLevelPermissions.SortUrl(UserLevelPermissions.zTableName))
                        __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                        __w.Write(UserLevelPermissions.zTableName.FldCaption)
                        __w.Write("</td><td style=""width: 10px;"">")
                        If UserLevelPermissions.zTableName.Sort = "ASC" Then
                            __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                        ElseIf UserLevelPermissions.zTableName.Sort = "DESC" Then
                            __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                        End If
                        __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                    End If
                End If
                ' The Permission column header follows the same rule. It is the last data column
                ' before the right-hand list options.
                If UserLevelPermissions.Permission.Visible Then
                    If UserLevelPermissions.SortUrl(UserLevelPermissions.Permission) = "" Then
                        __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                        __w.Write(UserLevelPermissions.Permission.FldCaption)
                        __w.Write("</td>" & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                        __w.Write(UserLevelPermissions.SortUrl(UserLevelPermissions.Permission))
                        __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                        __w.Write(UserLevelPermissions.Permission.FldCaption)
                        __w.Write("</td><td style=""width: 10px;"">")
                        If UserLevelPermissions.Permission.Sort = "ASC" Then
                            __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                        ElseIf UserLevelPermissions.Permission.Sort = "DESC" Then
                            __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                        End If
                        __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                    End If
                End If
                UserLevelPermissions_list.ListOptions.Render("header", "right")
                __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf & "</thead>" & vbCrLf & "<tbody><!-- Table body -->" & vbCrLf)
                ' StopRec is the last record number to write. During an export-all it is every
                ' record. Otherwise it is the end of the current page, capped at TotalRecs. For
                ' example, StartRec 41 with DisplayRecs 20 and TotalRecs 100 gives 60. With
                ' TotalRecs 55, the condition 55 > 60 fails and StopRec is 55.
                If UserLevelPermissions.ExportAll AndAlso AspNetMaker9_Travel_System_Centralized.ew_NotEmpty(UserLevelPermissions.Export) Then
                    UserLevelPermissions_list.StopRec = UserLevelPermissions_list.TotalRecs
                Else
                    If UserLevelPermissions_list.TotalRecs > UserLevelPermissions_list.StartRec + UserLevelPermissions_list.DisplayRecs - 1 Then
                        UserLevelPermissions_list.StopRec = UserLevelPermissions_list.StartRec + UserLevelPermissions_list.DisplayRecs - 1
                    Else
                        UserLevelPermissions_list.StopRec = UserLevelPermissions_list.TotalRecs
                    End If
                End If
                ' The reader can only move forward, so rows before the page are consumed one by
                ' one. StartRec 41 means 40 reads, each adding 1 to RecCnt, until the reader sits
                ' just before record 41.
                If UserLevelPermissions_list.Recordset IsNot Nothing AndAlso UserLevelPermissions_list.Recordset.HasRows Then
                    For i As Integer = 1 To UserLevelPermissions_list.StartRec - 1
                        If UserLevelPermissions_list.Recordset.Read() Then
                            UserLevelPermissions_list.RecCnt += 1
                        End If
                    Next
                ElseIf Not UserLevelPermissions.AllowAddDeleteRow AndAlso UserLevelPermissions_list.StopRec = 0 Then
                    UserLevelPermissions_list.StopRec = UserLevelPermissions.GridAddRowCount
                End If
                ' An aggregate-init pass through RenderRow runs once before any data row. The
                ' attributes are reset first, so it starts clean.
                UserLevelPermissions.RowType = EW_ROWTYPE_AGGREGATEINIT
                UserLevelPermissions.ResetAttrs()
                UserLevelPermissions_list.RenderRow()
                ' RowCnt counts only the rows written on this page and numbers the row anchors
                ' below. RecCnt keeps counting absolute record positions.
                UserLevelPermissions_list.RowCnt = 0
                ' Once Read returns False, eof stays True and no further reads are attempted. The
                ' loop still runs until RecCnt reaches StopRec.
                Dim eof As Boolean = False
                Do While UserLevelPermissions_list.RecCnt < UserLevelPermissions_list.StopRec
                    ' In grid add mode nothing is read, and each pass only advances the counters.
                    If UserLevelPermissions.CurrentAction <> "gridadd" AndAlso Not eof Then
                        eof = Not UserLevelPermissions_list.Recordset.Read()
                    End If
                    UserLevelPermissions_list.RecCnt += 1
                    ' Only records at or after StartRec produce a table row. After the skip loop
                    ' above, this holds for every pass that follows a successful skip.
                    If UserLevelPermissions_list.RecCnt >= UserLevelPermissions_list.StartRec Then
                        UserLevelPermissions_list.RowCnt += 1
                        ' KeyCount is taken from RowIndex, converted to an integer by the shared
                        ' helper.
                        UserLevelPermissions_list.KeyCount = AspNetMaker9_Travel_System_Centralized.ew_ConvertToInt(UserLevelPermissions_list.RowIndex)
                        ' Attributes and the CSS class are cleared for each row, so settings from
                        ' the previous row do not carry over.
                        UserLevelPermissions.ResetAttrs()
                        UserLevelPermissions.CssClass = ""
                        If UserLevelPermissions.CurrentAction = "gridadd" Then
                        Else
                            ' Copies the reader's current row into the field objects. RenderRow
                            ' then turns these values into view values.
                            UserLevelPermissions_list.LoadRowValues(UserLevelPermissions_list.Recordset)
                        End If
                        ' Each written row is rendered as a view row. The mouse and click handlers
                        ' added next give the client-side highlight and select behavior.
                        UserLevelPermissions.RowType = EW_ROWTYPE_VIEW
                        AspNetMaker9_Travel_System_Centralized.ew_SetAttr(UserLevelPermissions.RowAttrs, New String(,) {{"onmouseover", "ew_MouseOver(event, this);"}, {"onmouseout", "ew_MouseOut(event, this);"}, {"onclick", "ew_Click(event, this);"}})
                        ' RenderRow must run before the cells are written, because it fills
                        ' ListViewValue and the cell and view attributes used below. The list
                        ' options are rendered per row after it.
                        UserLevelPermissions_list.RenderRow()
                        UserLevelPermissions_list.RenderListOptions()
                        __w.Write(vbCrLf & vbTab & "<tr")
                        __w.Write(UserLevelPermissions.RowAttributes)
                        __w.Write(">" & vbCrLf)
                        UserLevelPermissions_list.ListOptions.Render("body", "left")
                        If UserLevelPermissions.UserLevelID.Visible Then
                            __w.Write(vbCrLf & vbTab & vbTab & "<td")
                            __w.Write(UserLevelPermissions.UserLevelID.CellAttributes)
                            __w.Write(">" & vbCrLf & "<div")
                            __w.Write(UserLevelPermissions.UserLevelID.ViewAttributes)
                            __w.Write(">")
                            __w.Write(UserLevelPermissions.UserLevelID.ListViewValue)
                            __w.Write("</div>" & vbCrLf & "<a name=""")
                            ' The anchor name is PageObjName, then "_row_", then RowCnt. For
                            ' example, the third row on a page gets PageObjName & "_row_3". It is
                            ' written only when the UserLevelID column is visible.
                            __w.Write(UserLevelPermissions_list.PageObjName & "_row_" & UserLevelPermissions_list.RowCnt)
                            __w.Write(""" id=""")
                            __w.Write(UserLevelPermissions_list.PageObjName & "_row_" & UserLevelPermissions_list.RowCnt)
                            __w.Write("""></a></td>" & vbCrLf & vbTab)
                        End If
                        ' The zTableName cell writes its cell attributes, view attributes and
                        ' ListViewValue, and no anchor.
                        If UserLevelPermissions.zTableName.Visible Then
                            __w.Write(vbCrLf & vbTab & vbTab & "<td")
                            __w.Write(UserLevelPermissions.zTableName.CellAttributes)
                            __w.Write(">" & vbCrLf & "<div")
                            __w.Write(UserLevelPermissions.zTableName.ViewAttributes)
                            __w.Write(">")
                            __w.Write(UserLevelPermissions.zTableName.ListViewValue)
                            __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab)
                        End If
                        ' The Permission cell follows the same layout as zTableName.
                        If UserLevelPermissions.Permission.Visible Then
                            __w.Write(vbCrLf & vbTab & vbTab & "<td")
                            __w.Write(UserLevelPermissions.Permission.CellAttributes)
                            __w.Write(">" & vbCrLf & "<div")
                            __w.Write(UserLevelPermissions.Permission.ViewAttributes)
                            __w.Write(">")
                            __w.Write(UserLevelPermissions.Permission.ListViewValue)
                            __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab)
                        End If
                        UserLevelPermissions_list.ListOptions.Render("body", "right")
                        __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf)
                    End If
                Loop
                __w.Write(vbCrLf & "</tbody>" & vbCrLf & "</table>" & vbCrLf)
            End If
            __w.Write(vbCrLf & "</div>" & vbCrLf & "</form>" & vbCrLf)
            ' The reader is closed and disposed once all rows are written. This runs whether or
            ' not the table was drawn, as long as a recordset was loaded. Nothing after this point
            ' reads from it.
            If UserLevelPermissions_list.Recordset IsNot Nothing Then
                UserLevelPermissions_list.Recordset.Close()
                UserLevelPermissions_list.Recordset.Dispose()
            End If
            ' The lower panel mirrors the upper one, but only when there are records and no export
            ' is in progress.
            If UserLevelPermissions_list.TotalRecs > 0 Then
                If AspNetMaker9_Travel_System_Centralized.ew_Empty(UserLevelPermissions.Export) Then
                    __w.Write(vbCrLf & "<div class=""ewGridLowerPanel"">" & vbCrLf)
                    If UserLevelPermissions.CurrentAction <> "gridadd" AndAlso UserLevelPermissions.CurrentAction <> "gridedit" Then
                        __w.Write(vbCrLf & "<form name=""ewpagerform"" id=""ewpagerform"" class=""ewForm"">" & vbCrLf & "<table border=""0"" cellspacing=""0"" cellpadding=""0"" class=""ewPager"">" & vbCrLf & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & "<td>" & vbCrLf)
                        ' Normally the pager already exists from the upper panel. It is rebuilt
                        ' from the same three counts only if the upper panel skipped it.
                        If UserLevelPermissions_list.Pager Is Nothing Then UserLevelPermissions_list.Pager = New AspNetMaker9_Travel_System_Centralized.cPrevNextPager(UserLevelPermissions_list.StartRec, UserLevelPermissions_list.DisplayRecs, UserLevelPermissions_list.TotalRecs)
                        If UserLevelPermissions_list.Pager.RecordCount > 0 Then
                            __w.Write(vbCrLf & vbTab & "<table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td><span class=""aspnetmaker"">")
                            __w.Write(Language.Phrase("Page"))
                            __w.Write("&nbsp;</span></td>" & vbCrLf & "<!--first page button-->" & vbCrLf & vbTab)
                            ' The lower navigation buttons repeat the upper ones exactly, so both
                            ' panels link to the same start positions.
                            If UserLevelPermissions_list.Pager.FirstButton.Enabled Then
                                __w.Write(vbCrLf & vbTab & "<td><a href=""")
                                __w.Write(UserLevelPermissions_list.PageUrl)
                                __w.Write("start=")
                                __w.Write(UserLevelPermissions_list.Pager.FirstButton.Start)
                                __w.Write("""><img src=""aspximages/first.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerFirst"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                            Else
                                __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/firstdisab.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerFirst"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                            End If
                            __w.Write(vbCrLf & "<!--previous page button-->" & vbCrLf & vbTab)
                            If UserLevelPermissions_list.Pager.PrevButton.Enabled Then
                                __w.Write(vbCrLf & vbTab & "<td><a href=""")
                                __w.Write(UserLevelPermissions_list.PageUrl)
                                __w.Write("start=")
                                __w.Write(UserLevelPermissions_list.Pager.PrevButton.Start)
                                __w.Write("""><img src=""aspximages/prev.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerPrevious"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                            Else
                                __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/prevdisab.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerPrevious"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                            End If
                            __w.Write(vbCrLf & "<!--current page number-->" & vbCrLf & vbTab & "<td><input type=""text"" name=""")
                            __w.Write(ew_PageNoName)
                            __w.Write(""" id=""")
                            __w.Write(ew_PageNoName)
                            __w.Write(""" value=""")
                            __w.Write(UserLevelPermissions_list.Pager.CurrentPage)
                            __w.Write(""" size=""4"" /></td>" & vbCrLf & "<!--next page button-->" & vbCrLf & vbTab)
                            If UserLevelPermissions_list.Pager.NextButton.Enabled Then
                                __w.Write(vbCrLf & vbTab & "<td><a href=""")
                                __w.Write(UserLevelPermissions_list.PageUrl)
                                __w.Write("start=")
                                __w.Write(UserLevelPermissions_list.Pager.NextButton.Start)
                                __w.Write("""><img src=""aspximages/next.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerNext"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                            Else
                                __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/nextdisab.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerNext"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                            End If
                            __w.Write(vbCrLf & "<!--last page button-->" & vbCrLf & vbTab)
                            If UserLevelPermissions_list.Pager.LastButton.Enabled Then
                                __w.Write(vbCrLf & vbTab & "<td><a href=""")
                                __w.Write(UserLevelPermissions_list.PageUrl)
                                __w.Write("start=")
                                __w.Write(UserLevelPermissions_list.Pager.LastButton.Start)
                                __w.Write("""><img src=""aspximages/last.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerLast"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbTab & vbCrLf & vbTab)
                            Else
                                __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/lastdisab.gif"" alt=""")
                                __w.Write(Language.Phrase("PagerLast"))
                                __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                            End If
                            __w.Write(vbCrLf & vbTab & "<td><span class=""aspnetmaker"">&nbsp;")
                            __w.Write(Language.Phrase("Of"))
                            __w.Write("&nbsp;")
                            __w.Write(UserLevelPermissions_list.Pager.PageCount)
                            __w.Write("</span></td>" & vbCrLf & vbTab & "</tr></table>" & vbCrLf & vbTab & "</td>" & vbTab & vbCrLf & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & "<td>" & vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                            __w.Write(Language.Phrase("Record"))
                            __w.Write("&nbsp;")
                            __w.Write(UserLevelPermissions_list.Pager.FromIndex)
                            __w.Write("&nbsp;")
                            __w.Write(Language.Phrase("To"))
                            __w.Write("&nbsp;")
                            __w.Write(UserLevelPermissions_list.Pager.ToIndex)
                            __w.Write("&nbsp;")
                            __w.Write(Language.Phrase("Of"))
                            __w.Write("&nbsp;")
                            __w.Write(UserLevelPermissions_list.Pager.RecordCount)
                            __w.Write("</span>" & vbCrLf)
                        Else
                            ' The same permission and search-marker rules as the upper panel
                            ' choose the empty-result message.
                            If Security.CanList Then
                                If UserLevelPermissions_list.SearchWhere = "0=101" Then
                                    __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                                    __w.Write(Language.Phrase("EnterSearchCriteria"))
                                    __w.Write("</span>" & vbCrLf & vbTab)
                                Else
                                    __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                                    __w.Write(Language.Phrase("NoRecord"))
                                    __w.Write("</span>" & vbCrLf & vbTab)
                                End If
                            Else
                                __w.Write(vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                                __w.Write(Language.Phrase("NoPermission"))
                                __w.Write("</span>" & vbCrLf & vbTab)
                            End If
                        End If
                        __w.Write(vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                        If UserLevelPermissions_list.TotalRecs > 0 Then
                            __w.Write(vbCrLf & vbTab & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & vbTab & "<td><table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td>")
                            __w.Write(Language.Phrase("RecordsPerPage"))
                            __w.Write("&nbsp;</td><td>" & vbCrLf & "<input type=""hidden"" id=""t"" name=""t"" value=""UserLevelPermissions"" />" & vbCrLf & "<select name=""")
                            __w.Write(ew_RecPerPage)
                            __w.Write(""" id=""")
                            __w.Write(ew_RecPerPage)
                            __w.Write(""" onchange=""this.form.submit();"" class=""aspnetmaker"">" & vbCrLf & "<option value=""20""")
                            ' The selected page size is marked by the same 20/50/100 rule as in
                            ' the upper panel.
                            If UserLevelPermissions_list.DisplayRecs = 20 Then __w.Write(" selected=""selected""")
                            __w.Write(">20</option>" & vbCrLf & "<option value=""50""")
                            If UserLevelPermissions_list.DisplayRecs = 50 Then __w.Write(" selected=""selected""")
                            __w.Write(">50</option>" & vbCrLf & "<option value=""100""")
                            If UserLevelPermissions_list.DisplayRecs = 100 Then __w.Write(" selected=""selected""")
                            __w.Write(">100</option>" & vbCrLf & "</select></td></tr></table>" & vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                        End If
                        __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf & "</table>" & vbCrLf & "</form>" & vbCrLf)
                    End If
                    __w.Write(vbCrLf & "<div class=""aspnetmaker"">" & vbCrLf)
                    ' The Add link is repeated below the grid under the same CanAdd check.
                    If Security.CanAdd Then
                        __w.Write(vbCrLf & "<a class=""ewGridLink"" href=""")
                        __w.Write(UserLevelPermissions_list.AddUrl)
                        __w.Write(""">")
                        __w.Write(Language.Phrase("AddLink"))
                        __w.Write("</a>&nbsp;&nbsp;" & vbCrLf)
                    End If
                    __w.Write(vbCrLf & "</div>" & vbCrLf & "</div>" & vbCrLf)
                End If
            End If
            ' Closes the outer grid table opened before the upper panel.
            __w.Write(vbCrLf & "</td></tr></table>" & vbCrLf)
            If UserLevelPermissions.Export = "" AndAlso UserLevelPermissions.CurrentAction = "" Then
            End If
            ' The page footer is written after the grid, whether or not an export is in progress.
            UserLevelPermissions_list.ShowPageFooter()
            If AspNetMaker9_Travel_System_Centralized.ew_Empty(UserLevelPermissions.Export) Then
                ' The startup script block is written only in normal view, never in exports.
                __w.Write(vbCrLf & "<script language=""JavaScript"" type=""text/javascript"">" & vbCrLf & "<!--" & vbCrLf & "// Write your table-specific startup script here" & vbCrLf & "// document.write(""page loaded"");" & vbCrLf & "//-->" & vbCrLf & "</script>" & vbCrLf)
            End If
        End Sub

        ''' <summary>
        ''' Sets the page's code page and master page, runs culture setup, and registers the
        ''' "Content" template, whose builder is __BuildControlContent.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(__ctrl As UserLevelPermissionslist)
            ' Code page 65001 is UTF-8, which matches the UTF-8 resource segments written during
            ' rendering.
            __ctrl.CodePage = 65001
            __ctrl.MasterPageFile = "masterpage.master"
            Me.InitializeCulture()
            ' The content template is built by __BuildControlContent, which attaches
            ' __RenderContent as the render delegate.
            Me.AddContentTemplate("Content", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent)))
            Dim parser As IParserAccessor = __ctrl
            ' A single newline literal is the page's only directly parsed child. All visible
            ' output comes through the master page's content region.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        End Sub

        ''' <summary>
        ''' The order matters. The string resource pointer is set before the control tree is built
        ''' and before rendering reads resource slices, and the file dependencies are added after
        ''' the tree exists.
        ''' </summary>
        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Points this instance at the shared resource read by the first constructed instance,
            ' starting at offset 0.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -538546044
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace
