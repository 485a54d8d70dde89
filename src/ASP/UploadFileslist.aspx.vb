' Renders the admin list page for the UploadFiles table into the master page's "Content"
' placeholder, with a pager, an add link, a sortable grid of the current page's records, and
' export-aware variations. The constructor fills three shared fields the first time the class is
' constructed. FrameworkInitialize then hands the string resource to the instance, builds the
' control tree and attaches the dependency list. __BuildControlTree registers a template whose
' builder, __BuildControlContent, installs __RenderContent as the render delegate, so the markup
' is written directly at render time rather than built from child controls. __RenderContent works
' through the UploadFiles table object and the UploadFiles_list page object. It loads the
' recordset first, then works out the paging window, writes the header and rows, and closes the
' recordset before writing the lower panel.
Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class UploadFileslist
    Inherits Global.UploadFileslist

    ''' <summary>
    ''' Shared across every instance of the page, so the string resource and dependency list are
    ''' built by the first constructor only and reused by later requests.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' Result of ReadStringResource; FrameworkInitialize passes it to each instance through
    ''' SetStringResourcePointer so that WriteUTF8ResourceString in __RenderContent has text to read
    ''' from.
    ''' </summary>
    Private Shared __stringResource As Object
    ''' <summary>
    ''' Wrapped form of the six dependency paths; each instance re-attaches it in
    ''' FrameworkInitialize.
    ''' </summary>
    Private Shared __fileDependencies As Object

    ''' <summary>
    ''' Sets the page's virtual path for every instance, fills the shared fields once, and sets the
    ''' script timeout on every construction.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        ' Assigned before the shared check so each instance gets its path, not only the one that
        ' fills the shared fields.
        Me.AppRelativeVirtualPath = "~/Admin/UploadFileslist.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            ' New String(5) allocates six elements, indices 0 through 5, matching the six paths
            ' assigned below.
            Dim dependencies As String() = New String(5) {}
            dependencies(0) = "~/Admin/UploadFileslist.aspx"
            dependencies(1) = "~/Admin/ewmenu.ascx"
            dependencies(2) = "~/Admin/ewmenu.ascx.vb"
            dependencies(3) = "~/Admin/masterpage.master"
            dependencies(4) = "~/Admin/masterpage.master.vb"
            dependencies(5) = "~/Admin/UploadFileslist.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            ' The flag is set only after both shared fields are filled, so if either step throws,
            ' the next constructed instance tries again.
            __initialized = True
        End If
        ' ScriptTimeout is measured in seconds and is set on every instance, outside the one-time
        ' block.
        Me.Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Called when the "Content" template is instantiated; rather than adding child controls, it
    ''' makes __RenderContent write the container's output.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlContent(__ctrl As System.Web.UI.Control)
        __ctrl.SetRenderMethodDelegate(New System.Web.UI.RenderMethod(AddressOf __RenderContent))
    End Sub

    ''' <summary>
    ''' Writes the whole content area in a fixed order: optional client script, title and messages,
    ''' an upper panel, the grid form, a lower panel and the footer. The list object's paging fields
    ''' (StartRec, StopRec, RecCnt, RowCnt) are set here and read back by later steps, so their
    ''' order matters.
    ''' </summary>
    Private Sub __RenderContent(__w As System.Web.UI.HtmlTextWriter, parameterContainer As System.Web.UI.Control)
        __w.Write(vbCrLf)
        ' An empty Export means a normal browser view; client script, pagers and add links are
        ' written only in that case, so exported output gets just the title, messages and grid.
        If ew_Empty(UploadFiles.Export) Then
            ' Writes a slice of the shared string resource selected by offset and length; the
            ' literal validation line is placed between two such slices.
            Me.WriteUTF8ResourceString(__w, 3949, 544, True)
            ' Turns on client-side required-field validation for the list object in the emitted
            ' script.
            __w.Write(vbCrLf & "UploadFiles_list.ValidateRequired = true; // uses JavaScript validation" & vbCrLf)
            Me.WriteUTF8ResourceString(__w, 4493, 426, True)
        End If
        ' Loaded before any paging value is read. Rows are read forward from this recordset in the
        ' loops below, and it is closed after the grid.
        UploadFiles_list.Recordset = UploadFiles_list.LoadRecordset()
        ' Reset to 1 so that SetUpStartRec, when it runs, starts from the first record. When
        ' SetUpStartRec is skipped, output also begins at record 1.
        UploadFiles_list.StartRec = 1
        ' A non-positive page size means show everything. For example, DisplayRecs 0 with
        ' TotalRecs 57 becomes 57, giving one page of 57 rows.
        If UploadFiles_list.DisplayRecs <= 0 Then UploadFiles_list.DisplayRecs = UploadFiles_list.TotalRecs
        ' SetUpStartRec is skipped only when ExportAll is true and Export is non-empty; an export
        ' of all records therefore always starts at record 1.
        If Not UploadFiles.ExportAll OrElse Not ew_NotEmpty(UploadFiles.Export) Then UploadFiles_list.SetUpStartRec()
        __w.Write(vbCrLf & "<p class=""aspnetmaker ewTitle"" style=""white-space: nowrap;"">")
        __w.Write(Language.Phrase("TblTypeTABLE"))
        __w.Write(UploadFiles.TableCaption)
        __w.Write(vbCrLf & "&nbsp;&nbsp;")
        UploadFiles_list.ExportOptions.Render("body")
        __w.Write(vbCrLf & "</p>" & vbCrLf)
        UploadFiles_list.ShowPageHeader()
        UploadFiles_list.ShowMessage()
        ' This outer grid table stays open through both panels and the form; it is closed just
        ' before the page footer.
        __w.Write(vbCrLf & "<br />" & vbCrLf & "<table cellspacing=""0"" class=""ewGrid""><tr><td class=""ewGridContent"">" & vbCrLf)
        If ew_Empty(UploadFiles.Export) Then
            __w.Write(vbCrLf & "<div class=""ewGridUpperPanel"">" & vbCrLf)
            ' The pager form is left out while the table is in grid-add or grid-edit mode, but the
            ' add link below is still written.
            If UploadFiles.CurrentAction <> "gridadd" AndAlso UploadFiles.CurrentAction <> "gridedit" Then
                __w.Write(vbCrLf & "<form name=""ewpagerform"" id=""ewpagerform"" class=""ewForm"">" & vbCrLf & "<table border=""0"" cellspacing=""0"" cellpadding=""0"" class=""ewPager"">" & vbCrLf & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & "<td>" & vbCrLf)
                ' Created on first use from the current StartRec, DisplayRecs and TotalRecs. The
                ' lower panel checks the same property, so it reuses this instance when it exists.
                If UploadFiles_list.Pager Is Nothing Then UploadFiles_list.Pager = New cPrevNextPager(UploadFiles_list.StartRec, UploadFiles_list.DisplayRecs, UploadFiles_list.TotalRecs)
                ' A positive RecordCount draws the navigation buttons and record range; otherwise
                ' one of three messages is shown instead.
                If UploadFiles_list.Pager.RecordCount > 0 Then
                    __w.Write(vbCrLf & vbTab & "<table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td><span class=""aspnetmaker"">")
                    __w.Write(Language.Phrase("Page"))
                    __w.Write("&nbsp;</span></td>" & vbCrLf & "<!--first page button-->" & vbCrLf & vbTab)
                    ' Each of the four buttons follows the same pattern. When enabled, it links to
                    ' PageUrl with "start=" and the button's start record appended directly, so
                    ' PageUrl must already end in a query separator. When disabled, it shows the
                    ' greyed image without a link.
                    If UploadFiles_list.Pager.FirstButton.Enabled Then
                        __w.Write(vbCrLf & vbTab & "<td><a href=""")
                        __w.Write(UploadFiles_list.PageUrl)
                        __w.Write("start=")
                        __w.Write(UploadFiles_list.Pager.FirstButton.Start)
                        __w.Write("""><img src=""aspximages/first.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerFirst"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/firstdisab.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerFirst"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                    End If
                    __w.Write(vbCrLf & "<!--previous page button-->" & vbCrLf & vbTab)
                    If UploadFiles_list.Pager.PrevButton.Enabled Then
                        __w.Write(vbCrLf & vbTab & "<td><a href=""")
                        __w.Write(UploadFiles_list.PageUrl)
                        __w.Write("start=")
                        __w.Write(UploadFiles_list.Pager.PrevButton.Start)
                        __w.Write("""><img src=""aspximages/prev.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerPrevious"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/prevdisab.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerPrevious"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                    End If
                    ' The page-number box is named and identified by ew_PageNoName, so submitting
                    ' ewpagerform sends the typed page number under that name.
                    __w.Write(vbCrLf & "<!--current page number-->" & vbCrLf & vbTab & "<td><input type=""text"" name=""")
                    __w.Write(ew_PageNoName)
                    __w.Write(""" id=""")
                    __w.Write(ew_PageNoName)
                    __w.Write(""" value=""")
                    __w.Write(UploadFiles_list.Pager.CurrentPage)
                    __w.Write(""" size=""4"" /></td>" & vbCrLf & "<!--next page button-->" & vbCrLf & vbTab)
                    If UploadFiles_list.Pager.NextButton.Enabled Then
                        __w.Write(vbCrLf & vbTab & "<td><a href=""")
                        __w.Write(UploadFiles_list.PageUrl)
                        __w.Write("start=")
                        __w.Write(UploadFiles_list.Pager.NextButton.Start)
                        __w.Write("""><img src=""aspximages/next.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerNext"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/nextdisab.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerNext"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                    End If
                    __w.Write(vbCrLf & "<!--last page button-->" & vbCrLf & vbTab)
                    If UploadFiles_list.Pager.LastButton.Enabled Then
                        __w.Write(vbCrLf & vbTab & "<td><a href=""")
                        __w.Write(UploadFiles_list.PageUrl)
                        __w.Write("start=")
                        __w.Write(UploadFiles_list.Pager.LastButton.Start)
                        __w.Write("""><img src=""aspximages/last.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerLast"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbTab & vbCrLf & vbTab)
                    Else
                        __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/lastdisab.gif"" alt=""")
                        __w.Write(Language.Phrase("PagerLast"))
                        __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                    End If
                    ' Shows "of PageCount", then the record range FromIndex to ToIndex out of
                    ' RecordCount, all taken from the pager.
                    __w.Write(vbCrLf & vbTab & "<td><span class=""aspnetmaker"">&nbsp;")
                    __w.Write(Language.Phrase("Of"))
                    __w.Write("&nbsp;")
                    __w.Write(UploadFiles_list.Pager.PageCount)
                    __w.Write("</span></td>" & vbCrLf & vbTab & "</tr></table>" & vbCrLf & vbTab & "</td>" & vbTab & vbCrLf & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & "<td>" & vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                    __w.Write(Language.Phrase("Record"))
                    __w.Write("&nbsp;")
                    __w.Write(UploadFiles_list.Pager.FromIndex)
                    __w.Write("&nbsp;")
                    __w.Write(Language.Phrase("To"))
                    __w.Write("&nbsp;")
                    __w.Write(UploadFiles_list.Pager.ToIndex)
                    __w.Write("&nbsp;")
                    __w.Write(Language.Phrase("Of"))
                    __w.Write("&nbsp;")
                    __w.Write(UploadFiles_list.Pager.RecordCount)
                    __w.Write("</span>" & vbCrLf)
                Else
                    ' Message choice when the pager has no records: without list permission,
                    ' NoPermission; with permission and SearchWhere exactly "0=101", a prompt to
                    ' enter search criteria; otherwise NoRecord.
                    If Security.CanList Then
                        If UploadFiles_list.SearchWhere = "0=101" Then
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
                ' The page-size selector appears only when there are records. Changing it submits
                ' ewpagerform with the hidden table name and the chosen size under ew_RecPerPage.
                If UploadFiles_list.TotalRecs > 0 Then
                    __w.Write(vbCrLf & vbTab & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & vbTab & "<td><table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td>")
                    __w.Write(Language.Phrase("RecordsPerPage"))
                    __w.Write("&nbsp;</td><td>" & vbCrLf & "<input type=""hidden"" id=""t"" name=""t"" value=""UploadFiles"" />" & vbCrLf & "<select name=""")
                    __w.Write(ew_RecPerPage)
                    __w.Write(""" id=""")
                    __w.Write(ew_RecPerPage)
                    __w.Write(""" onchange=""this.form.submit();"" class=""aspnetmaker"">" & vbCrLf & "<option value=""20""")
                    ' Only 20, 50 and 100 are offered. If DisplayRecs is any other value, such as
                    ' the total count set when it was non-positive, no option is marked selected
                    ' and the browser shows the first option, 20.
                    If UploadFiles_list.DisplayRecs = 20 Then __w.Write(" selected=""selected""")
                    __w.Write(">20</option>" & vbCrLf & "<option value=""50""")
                    If UploadFiles_list.DisplayRecs = 50 Then __w.Write(" selected=""selected""")
                    __w.Write(">50</option>" & vbCrLf & "<option value=""100""")
                    If UploadFiles_list.DisplayRecs = 100 Then __w.Write(" selected=""selected""")
                    __w.Write(">100</option>" & vbCrLf & "</select></td></tr></table>" & vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                End If
                __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf & "</table>" & vbCrLf & "</form>" & vbCrLf)
            End If
            __w.Write(vbCrLf & "<div class=""aspnetmaker"">" & vbCrLf)
            ' The add link is written only when Security.CanAdd is true; otherwise the surrounding
            ' div is left empty.
            If Security.CanAdd Then
                __w.Write(vbCrLf & "<a class=""ewGridLink"" href=""")
                __w.Write(UploadFiles_list.AddUrl)
                __w.Write(""">")
                __w.Write(Language.Phrase("AddLink"))
                __w.Write("</a>&nbsp;&nbsp;" & vbCrLf)
            End If
            __w.Write(vbCrLf & "</div>" & vbCrLf & "</div>" & vbCrLf)
        End If
        ' The grid form posts back to the page and carries the table name in the hidden "t" field;
        ' the form and middle panel are written even when there are no records.
        __w.Write(vbCrLf & "<form name=""fUploadFileslist"" id=""fUploadFileslist"" class=""ewForm"" method=""post"">" & vbCrLf & "<input type=""hidden"" name=""t"" id=""t"" value=""UploadFiles"" />" & vbCrLf & "<div id=""gmp_UploadFiles"" class=""ewGridMiddlePanel"">" & vbCrLf)
        ' With no records, the whole table is skipped, including the header, the aggregate-init
        ' render and the row loop.
        If UploadFiles_list.TotalRecs > 0 Then
            __w.Write(vbCrLf & "<table cellspacing=""0"" data-rowhighlightclass=""ewTableHighlightRow"" data-rowselectclass=""ewTableSelectRow"" data-roweditclass=""ewTableEditRow"" class=""ewTable ewTableSeparate"">" & vbCrLf)
            __w.Write(UploadFiles.TableCustomInnerHtml)
            __w.Write(vbCrLf & "<thead><!-- Table header -->" & vbCrLf & vbTab & "<tr class=""ewTableHeader"">" & vbCrLf)
            ' List options are rendered before their header cells are written on either side of
            ' the field columns.
            UploadFiles_list.RenderListOptions()
            UploadFiles_list.ListOptions.Render("header", "left")
            ' A visible column gets a plain caption when SortUrl is empty. Otherwise it becomes a
            ' clickable header that calls ew_Sort with that URL, shows an up image for ASC and a
            ' down image for DESC, and shows no image for any other Sort value.
            If UploadFiles.zUpload.Visible Then
                If UploadFiles.SortUrl(UploadFiles.zUpload) = "" Then
                    __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                    __w.Write(UploadFiles.zUpload.FldCaption)
                    __w.Write("</td>" & vbCrLf & vbTab)
                Else
                    __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                    __w.Write(UploadFiles.SortUrl(UploadFiles.zUpload))
                    __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                    __w.Write(UploadFiles.zUpload.FldCaption)
                    __w.Write("</td><td style=""width: 10px;"">")
                    If UploadFiles.zUpload.Sort = "ASC" Then
                        __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                    ElseIf UploadFiles.zUpload.Sort = "DESC" Then
                        __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                    End If
                    __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                End If
            End If
            ' Same header pattern as the upload column, applied to Title.
            If UploadFiles.Title.Visible Then
                If UploadFiles.SortUrl(UploadFiles.Title) = "" Then
                    __w.Write(vbCrLf & vbTab & vbTab & "<td>")
                    __w.Write(UploadFiles.Title.FldCaption)
                    __w.Write("</td>" & vbCrLf & vbTab)
                Else
                    __w.Write(vbCrLf & vbTab & vbTab & "<td><div class=""ewPointer"" onmousedown=""ew_Sort(event,'")
                    __w.Write(UploadFiles.SortUrl(UploadFiles.Title))
                    __w.Write("',1);"">" & vbCrLf & vbTab & vbTab & vbTab & "<table cellspacing=""0"" class=""ewTableHeaderBtn""><thead><tr><td>")
                    __w.Write(UploadFiles.Title.FldCaption)
                    __w.Write("</td><td style=""width: 10px;"">")
                    If UploadFiles.Title.Sort = "ASC" Then
                        __w.Write("<img src=""aspximages/sortup.gif"" width=""10"" height=""9"" border=""0"">")
                    ElseIf UploadFiles.Title.Sort = "DESC" Then
                        __w.Write("<img src=""aspximages/sortdown.gif"" width=""10"" height=""9"" border=""0"">")
                    End If
                    __w.Write("</td></tr></thead></table>" & vbCrLf & vbTab & vbTab & "</div></td>" & vbCrLf & vbTab)
                End If
            End If
            UploadFiles_list.ListOptions.Render("header", "right")
            __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf & "</thead>" & vbCrLf & "<tbody><!-- Table body -->" & vbCrLf)
            ' StopRec is the last record number to output. For example, StartRec 21 with
            ' DisplayRecs 20 gives 40 when TotalRecs is 45, and 35 when TotalRecs is 35. An export
            ' of all records ignores the page size and uses TotalRecs.
            If UploadFiles.ExportAll AndAlso ew_NotEmpty(UploadFiles.Export) Then
                UploadFiles_list.StopRec = UploadFiles_list.TotalRecs
            Else
                If UploadFiles_list.TotalRecs > UploadFiles_list.StartRec + UploadFiles_list.DisplayRecs - 1 Then
                    UploadFiles_list.StopRec = UploadFiles_list.StartRec + UploadFiles_list.DisplayRecs - 1
                Else
                    UploadFiles_list.StopRec = UploadFiles_list.TotalRecs
                End If
            End If
            Dim atEnd As Boolean
            ' Reads and discards the StartRec-1 rows before the page, adding one to RecCnt per
            ' successful read. For example, StartRec 21 skips 20 rows, so the loop below starts
            ' rendering at the 21st.
            If UploadFiles_list.Recordset IsNot Nothing AndAlso UploadFiles_list.Recordset.HasRows Then
                For i As Integer = 1 To UploadFiles_list.StartRec - 1
                    If UploadFiles_list.Recordset.Read() Then
                        UploadFiles_list.RecCnt += 1
                    End If
                Next
            ElseIf Not UploadFiles.AllowAddDeleteRow AndAlso UploadFiles_list.StopRec = 0 Then
                UploadFiles_list.StopRec = UploadFiles.GridAddRowCount
            End If
            ' One aggregate-init render happens before any data row; RowCnt is then reset so data
            ' rows are numbered from 1.
            UploadFiles.RowType = EW_ROWTYPE_AGGREGATEINIT
            UploadFiles.ResetAttrs()
            UploadFiles_list.RenderRow()
            UploadFiles_list.RowCnt = 0
            atEnd = False
            ' Runs until RecCnt reaches StopRec. Once Read returns false, atEnd stays true and no
            ' further reads are made, yet RecCnt still advances and rows are still written up to
            ' StopRec. No reads happen at all during grid-add.
            While UploadFiles_list.RecCnt < UploadFiles_list.StopRec
                If UploadFiles.CurrentAction <> "gridadd" AndAlso Not atEnd Then atEnd = Not UploadFiles_list.Recordset.Read()
                UploadFiles_list.RecCnt += 1
                ' After the skip loop, RecCnt is already StartRec-1, so this test is normally true
                ' from the first pass; RowCnt counts only rendered rows.
                If UploadFiles_list.RecCnt >= UploadFiles_list.StartRec Then
                    UploadFiles_list.RowCnt += 1
                    UploadFiles_list.KeyCount = ew_ConvertToInt(UploadFiles_list.RowIndex)
                    ' Attributes and the CSS class are cleared for each row so that values from
                    ' the previous row do not carry over.
                    UploadFiles.ResetAttrs()
                    UploadFiles.CssClass = ""
                    If UploadFiles.CurrentAction = "gridadd" Then
                    Else
                        UploadFiles_list.LoadRowValues(UploadFiles_list.Recordset)
                    End If
                    ' Each data row is rendered as a view row. The mouse-over, mouse-out and click
                    ' handlers are set on the row before RenderRow, and RowAttributes writes them
                    ' into the tr tag.
                    UploadFiles.RowType = EW_ROWTYPE_VIEW
                    ew_SetAttr(UploadFiles.RowAttrs, New String(,) {{"onmouseover", "ew_MouseOver(event, this);"}, {"onmouseout", "ew_MouseOut(event, this);"}, {"onclick", "ew_Click(event, this);"}})
                    UploadFiles_list.RenderRow()
                    ' Recomputed per row because the list option cells on both sides of the row
                    ' depend on that row's values.
                    UploadFiles_list.RenderListOptions()
                    __w.Write(vbCrLf & vbTab & "<tr")
                    __w.Write(UploadFiles.RowAttributes)
                    __w.Write(">" & vbCrLf)
                    UploadFiles_list.ListOptions.Render("body", "left")
                    ' In the upload cell, a non-null value is wrapped in an anchor when
                    ' LinkAttributes is non-empty and written bare otherwise. A DBNull value gives
                    ' a non-breaking space, except when CurrentAction is "I", "edit" or
                    ' "gridedit", where the cell is left empty.
                    If UploadFiles.zUpload.Visible Then
                        __w.Write(vbCrLf & vbTab & vbTab & "<td")
                        __w.Write(UploadFiles.zUpload.CellAttributes)
                        __w.Write(">" & vbCrLf)
                        If ew_NotEmpty(UploadFiles.zUpload.LinkAttributes) Then
                            If Not IsDBNull(UploadFiles.zUpload.Upload.DbValue) Then
                                __w.Write(vbCrLf & "<a")
                                __w.Write(UploadFiles.zUpload.LinkAttributes)
                                __w.Write(">")
                                __w.Write(UploadFiles.zUpload.ListViewValue)
                                __w.Write("</a>" & vbCrLf)
                            ElseIf UploadFiles.CurrentAction <> "I" AndAlso UploadFiles.CurrentAction <> "edit" AndAlso UploadFiles.CurrentAction <> "gridedit" Then
                                __w.Write(vbCrLf & "&nbsp;" & vbCrLf)
                            End If
                        Else
                            If Not IsDBNull(UploadFiles.zUpload.Upload.DbValue) Then
                                __w.Write(UploadFiles.zUpload.ListViewValue)
                                __w.Write(vbCrLf)
                            ElseIf UploadFiles.CurrentAction <> "I" AndAlso UploadFiles.CurrentAction <> "edit" AndAlso UploadFiles.CurrentAction <> "gridedit" Then
                                __w.Write(vbCrLf & "&nbsp;" & vbCrLf)
                            End If
                        End If
                        ' An empty named anchor, PageObjName followed by "_row_" and RowCnt, lets
                        ' a URL fragment jump to a rendered row; the third row on the page gets a
                        ' name ending in "_row_3". It is written only when the upload column is
                        ' visible.
                        __w.Write(vbCrLf & "<a name=""")
                        __w.Write(UploadFiles_list.PageObjName & "_row_" & UploadFiles_list.RowCnt)
                        __w.Write(""" id=""")
                        __w.Write(UploadFiles_list.PageObjName & "_row_" & UploadFiles_list.RowCnt)
                        __w.Write("""></a></td>" & vbCrLf & vbTab)
                    End If
                    ' The Title cell wraps ListViewValue in a div that carries the field's view
                    ' attributes.
                    If UploadFiles.Title.Visible Then
                        __w.Write(vbCrLf & vbTab & vbTab & "<td")
                        __w.Write(UploadFiles.Title.CellAttributes)
                        __w.Write(">" & vbCrLf & "<div")
                        __w.Write(UploadFiles.Title.ViewAttributes)
                        __w.Write(">")
                        __w.Write(UploadFiles.Title.ListViewValue)
                        __w.Write("</div>" & vbCrLf & "</td>" & vbCrLf & vbTab)
                    End If
                    UploadFiles_list.ListOptions.Render("body", "right")
                    __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf)
                End If
            End While
            __w.Write(vbCrLf & "</tbody>" & vbCrLf & "</table>" & vbCrLf)
        End If
        __w.Write(vbCrLf & "</div>" & vbCrLf & "</form>" & vbCrLf)
        ' Closed and disposed once the grid is written; the lower panel needs only the pager and
        ' the counts, not the recordset.
        If UploadFiles_list.Recordset IsNot Nothing Then
            UploadFiles_list.Recordset.Close()
            UploadFiles_list.Recordset.Dispose()
        End If
        ' The lower panel repeats the upper one, but only when records exist and the view is not
        ' an export. It reuses the pager created above or, if the upper panel did not build one,
        ' creates it here with the same values.
        If UploadFiles_list.TotalRecs > 0 Then
            If ew_Empty(UploadFiles.Export) Then
                __w.Write(vbCrLf & "<div class=""ewGridLowerPanel"">" & vbCrLf)
                If UploadFiles.CurrentAction <> "gridadd" AndAlso UploadFiles.CurrentAction <> "gridedit" Then
                    __w.Write(vbCrLf & "<form name=""ewpagerform"" id=""ewpagerform"" class=""ewForm"">" & vbCrLf & "<table border=""0"" cellspacing=""0"" cellpadding=""0"" class=""ewPager"">" & vbCrLf & vbTab & "<tr>" & vbCrLf & vbTab & vbTab & "<td>" & vbCrLf)
                    If UploadFiles_list.Pager Is Nothing Then UploadFiles_list.Pager = New cPrevNextPager(UploadFiles_list.StartRec, UploadFiles_list.DisplayRecs, UploadFiles_list.TotalRecs)
                    If UploadFiles_list.Pager.RecordCount > 0 Then
                        __w.Write(vbCrLf & vbTab & "<table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td><span class=""aspnetmaker"">")
                        __w.Write(Language.Phrase("Page"))
                        __w.Write("&nbsp;</span></td>" & vbCrLf & "<!--first page button-->" & vbCrLf & vbTab)
                        If UploadFiles_list.Pager.FirstButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(UploadFiles_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(UploadFiles_list.Pager.FirstButton.Start)
                            __w.Write("""><img src=""aspximages/first.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerFirst"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/firstdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerFirst"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        __w.Write(vbCrLf & "<!--previous page button-->" & vbCrLf & vbTab)
                        If UploadFiles_list.Pager.PrevButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(UploadFiles_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(UploadFiles_list.Pager.PrevButton.Start)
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
                        __w.Write(UploadFiles_list.Pager.CurrentPage)
                        __w.Write(""" size=""4"" /></td>" & vbCrLf & "<!--next page button-->" & vbCrLf & vbTab)
                        If UploadFiles_list.Pager.NextButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(UploadFiles_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(UploadFiles_list.Pager.NextButton.Start)
                            __w.Write("""><img src=""aspximages/next.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerNext"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></a></td>" & vbCrLf & vbTab)
                        Else
                            __w.Write(vbCrLf & vbTab & "<td><img src=""aspximages/nextdisab.gif"" alt=""")
                            __w.Write(Language.Phrase("PagerNext"))
                            __w.Write(""" width=""16"" height=""16"" border=""0""></td>" & vbCrLf & vbTab)
                        End If
                        __w.Write(vbCrLf & "<!--last page button-->" & vbCrLf & vbTab)
                        If UploadFiles_list.Pager.LastButton.Enabled Then
                            __w.Write(vbCrLf & vbTab & "<td><a href=""")
                            __w.Write(UploadFiles_list.PageUrl)
                            __w.Write("start=")
                            __w.Write(UploadFiles_list.Pager.LastButton.Start)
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
                        __w.Write(UploadFiles_list.Pager.PageCount)
                        __w.Write("</span></td>" & vbCrLf & vbTab & "</tr></table>" & vbCrLf & vbTab & "</td>" & vbTab & vbCrLf & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & "<td>" & vbCrLf & vbTab & "<span class=""aspnetmaker"">")
                        __w.Write(Language.Phrase("Record"))
                        __w.Write("&nbsp;")
                        __w.Write(UploadFiles_list.Pager.FromIndex)
                        __w.Write("&nbsp;")
                        __w.Write(Language.Phrase("To"))
                        __w.Write("&nbsp;")
                        __w.Write(UploadFiles_list.Pager.ToIndex)
                        __w.Write("&nbsp;")
                        __w.Write(Language.Phrase("Of"))
                        __w.Write("&nbsp;")
                        __w.Write(UploadFiles_list.Pager.RecordCount)
                        __w.Write("</span>" & vbCrLf)
                    Else
                        If Security.CanList Then
                            If UploadFiles_list.SearchWhere = "0=101" Then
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
                    If UploadFiles_list.TotalRecs > 0 Then
                        __w.Write(vbCrLf & vbTab & vbTab & "<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>" & vbCrLf & vbTab & vbTab & "<td><table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td>")
                        __w.Write(Language.Phrase("RecordsPerPage"))
                        __w.Write("&nbsp;</td><td>" & vbCrLf & "<input type=""hidden"" id=""t"" name=""t"" value=""UploadFiles"" />" & vbCrLf & "<select name=""")
                        __w.Write(ew_RecPerPage)
                        __w.Write(""" id=""")
                        __w.Write(ew_RecPerPage)
                        __w.Write(""" onchange=""this.form.submit();"" class=""aspnetmaker"">" & vbCrLf & "<option value=""20""")
                        If UploadFiles_list.DisplayRecs = 20 Then __w.Write(" selected=""selected""")
                        __w.Write(">20</option>" & vbCrLf & "<option value=""50""")
                        If UploadFiles_list.DisplayRecs = 50 Then __w.Write(" selected=""selected""")
                        __w.Write(">50</option>" & vbCrLf & "<option value=""100""")
                        If UploadFiles_list.DisplayRecs = 100 Then __w.Write(" selected=""selected""")
                        __w.Write(">100</option>" & vbCrLf & "</select></td></tr></table>" & vbCrLf & vbTab & vbTab & "</td>" & vbCrLf)
                    End If
                    __w.Write(vbCrLf & vbTab & "</tr>" & vbCrLf & "</table>" & vbCrLf & "</form>" & vbCrLf)
                End If
                __w.Write(vbCrLf & "<div class=""aspnetmaker"">" & vbCrLf)
                If Security.CanAdd Then
                    __w.Write(vbCrLf & "<a class=""ewGridLink"" href=""")
                    __w.Write(UploadFiles_list.AddUrl)
                    __w.Write(""">")
                    __w.Write(Language.Phrase("AddLink"))
                    __w.Write("</a>&nbsp;&nbsp;" & vbCrLf)
                End If
                __w.Write(vbCrLf & "</div>" & vbCrLf & "</div>" & vbCrLf)
            End If
        End If
        ' Closes the outer grid table opened before the upper panel, in every mode including
        ' export.
        __w.Write(vbCrLf & "</td></tr></table>" & vbCrLf)
        UploadFiles_list.ShowPageFooter()
        ' The placeholder startup script is written only in normal browser view.
        If ew_Empty(UploadFiles.Export) Then __w.Write(vbCrLf & "<script language=""JavaScript"" type=""text/javascript"">" & vbCrLf & "<!--" & vbCrLf & "// Write your table-specific startup script here" & vbCrLf & "// document.write(""page loaded"");" & vbCrLf & "//-->" & vbCrLf & "</script>" & vbCrLf)
    End Sub

    ''' <summary>
    ''' Sets UTF-8 output (code page 65001) and the master page file, initializes culture, and
    ''' registers the "Content" template before adding a line-break literal as the page's own child.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlTree(__ctrl As UploadFileslist)
        __ctrl.CodePage = 65001
        __ctrl.MasterPageFile = "masterpage.master"
        ' Culture is initialized before the content template is registered, so phrases written
        ' later at render time come after this step.
        Me.InitializeCulture()
        Me.AddContentTemplate("Content", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf __BuildControlContent)))
        Dim parser As System.Web.UI.IParserAccessor = __ctrl
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf))
    End Sub

    ''' <summary>
    ''' Order matters: after the base initialization, the string resource pointer must be set before
    ''' rendering can call WriteUTF8ResourceString, then the control tree is built and the shared
    ''' dependencies are attached.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
    End Sub

    ''' <summary>
    ''' Returns the same constant for every instance of this page type.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return 1715848662
    End Function

    ''' <summary>
    ''' Delegates request processing to the base page without adding anything.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(context As System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub

End Class
End Namespace
