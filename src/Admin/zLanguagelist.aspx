<%@ Page Language="VB" MasterPageFile="masterpage.master" CodePage="65001" CodeBehind="zLanguagelist.aspx.vb" Inherits="zLanguagelist" %>
<asp:Content ID="Content" ContentPlaceHolderID="Content" Runat="Server">
<% If ew_Empty(zLanguage.Export) Then %>
<script language="JavaScript" type="text/javascript">
<!--
zLanguage_list.ValidateRequired = true; // uses JavaScript validation
//-->
</script>
<% End If %>
<% If Not ew_Empty(zLanguage.Export) AndAlso zLanguage.Export = "print" Then %>
<% End If %>
<%
' Set up Record Set
zLanguage_list.Recordset = zLanguage_list.LoadRecordset()
zLanguage_list.StartRec = 1
If zLanguage_list.DisplayRecs <= 0 Then ' Display all records
	zLanguage_list.DisplayRecs = zLanguage_list.TotalRecs
End If
If Not (zLanguage.ExportAll AndAlso ew_NotEmpty(zLanguage.Export)) Then zLanguage_list.SetUpStartRec() ' Set up start record position
%>
<p class="aspnetmaker ewTitle" style="white-space: nowrap;"><%= Language.Phrase("TblTypeVIEW") %><%= zLanguage.TableCaption %>
&nbsp;&nbsp;<% 
zLanguage_list.ExportOptions.Render("body") 
%>
</p>
<% zLanguage_list.ShowPageHeader() %>
<% zLanguage_list.ShowMessage() %>
<br />
<table cellspacing="0" class="ewGrid"><tr><td class="ewGridContent">
<%
	If ew_Empty(zLanguage.Export) Then
%>
<div class="ewGridUpperPanel">
<%	If Not (zLanguage.CurrentAction = "gridadd" OrElse zLanguage.CurrentAction = "gridedit") Then ' non grid add/edit mode %>
<form name="ewpagerform" id="ewpagerform" class="ewForm">
<table border="0" cellspacing="0" cellpadding="0" class="ewPager">
	<tr>
		<td>
<%
	If zLanguage_list.Pager Is Nothing Then zLanguage_list.Pager = New cPrevNextPager(zLanguage_list.StartRec, zLanguage_list.DisplayRecs, zLanguage_list.TotalRecs)
	If zLanguage_list.Pager.RecordCount > 0 Then
%>
	<table border="0" cellspacing="0" cellpadding="0"><tr><td><span class="aspnetmaker"><%= Language.Phrase("Page") %>&nbsp;</span></td>
<!--first page button-->
	<% If zLanguage_list.Pager.FirstButton.Enabled Then %>
	<td><a href="<%= zLanguage_list.PageUrl %>start=<%= zLanguage_list.Pager.FirstButton.Start %>"><img src="aspximages/first.gif" alt="<%= Language.Phrase("PagerFirst") %>" width="16" height="16" border="0"></a></td>
	<% Else %>
	<td><img src="aspximages/firstdisab.gif" alt="<%= Language.Phrase("PagerFirst") %>" width="16" height="16" border="0"></td>
	<% End If %>
<!--previous page button-->
	<% If zLanguage_list.Pager.PrevButton.Enabled Then %>
	<td><a href="<%= zLanguage_list.PageUrl %>start=<%= zLanguage_list.Pager.PrevButton.Start %>"><img src="aspximages/prev.gif" alt="<%= Language.Phrase("PagerPrevious") %>" width="16" height="16" border="0"></a></td>
	<% Else %>
	<td><img src="aspximages/prevdisab.gif" alt="<%= Language.Phrase("PagerPrevious") %>" width="16" height="16" border="0"></td>
	<% End If %>
<!--current page number-->
	<td><input type="text" name="<%= ew_PageNoName %>" id="<%= ew_PageNoName %>" value="<%= zLanguage_list.Pager.CurrentPage %>" size="4" /></td>
<!--next page button-->
	<% If zLanguage_list.Pager.NextButton.Enabled Then %>
	<td><a href="<%= zLanguage_list.PageUrl %>start=<%= zLanguage_list.Pager.NextButton.Start %>"><img src="aspximages/next.gif" alt="<%= Language.Phrase("PagerNext") %>" width="16" height="16" border="0"></a></td>
	<% Else %>
	<td><img src="aspximages/nextdisab.gif" alt="<%= Language.Phrase("PagerNext") %>" width="16" height="16" border="0"></td>
	<% End If %>
<!--last page button-->
	<% If zLanguage_list.Pager.LastButton.Enabled Then %>
	<td><a href="<%= zLanguage_list.PageUrl %>start=<%= zLanguage_list.Pager.LastButton.Start %>"><img src="aspximages/last.gif" alt="<%= Language.Phrase("PagerLast") %>" width="16" height="16" border="0"></a></td>	
	<% Else %>
	<td><img src="aspximages/lastdisab.gif" alt="<%= Language.Phrase("PagerLast") %>" width="16" height="16" border="0"></td>
	<% End If %>
	<td><span class="aspnetmaker">&nbsp;<%= Language.Phrase("Of") %>&nbsp;<%= zLanguage_list.Pager.PageCount %></span></td>
	</tr></table>
	</td>	
	<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>
	<td>
	<span class="aspnetmaker"><%= Language.Phrase("Record") %>&nbsp;<%= zLanguage_list.Pager.FromIndex %>&nbsp;<%= Language.Phrase("To") %>&nbsp;<%= zLanguage_list.Pager.ToIndex %>&nbsp;<%= Language.Phrase("Of") %>&nbsp;<%= zLanguage_list.Pager.RecordCount %></span>
<%
	Else
		If Security.CanList Then
			If zLanguage_list.SearchWhere = "0=101" Then
%>
	<span class="aspnetmaker"><%= Language.Phrase("EnterSearchCriteria") %></span>
	<% Else %>
	<span class="aspnetmaker"><%= Language.Phrase("NoRecord") %></span>
	<% End If %>
		<% Else %>
	<span class="aspnetmaker"><%= Language.Phrase("NoPermission") %></span>
	<% End If %>
	<% End If %>
		</td>
<% If zLanguage_list.TotalRecs > 0 Then %>
		<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>
		<td><table border="0" cellspacing="0" cellpadding="0"><tr><td><%= Language.Phrase("RecordsPerPage") %>&nbsp;</td><td>
<input type="hidden" id="t" name="t" value="zLanguage" />
<select name="<%= ew_RecPerPage %>" id="<%= ew_RecPerPage %>" onchange="this.form.submit();" class="aspnetmaker">
<option value="20"<% If zLanguage_list.DisplayRecs = 20 Then Response.Write(" selected=""selected""") %>>20</option>
<option value="50"<% If zLanguage_list.DisplayRecs = 50 Then Response.Write(" selected=""selected""") %>>50</option>
<option value="100"<% If zLanguage_list.DisplayRecs = 100 Then Response.Write(" selected=""selected""") %>>100</option>
</select></td></tr></table>
		</td>
<% End If %>
	</tr>
</table>
</form>
<% End If %>
<div class="aspnetmaker">
<% If Security.CanAdd Then %>
<a class="ewGridLink" href="<%= zLanguage_list.AddUrl %>"><%= Language.Phrase("AddLink") %></a>&nbsp;&nbsp;
<% End If %>
</div>
</div>
	<% End If %>
<form name="fzLanguagelist" id="fzLanguagelist" class="ewForm" method="post">
<input type="hidden" name="t" id="t" value="zLanguage" />
<div id="gmp_zLanguage" class="ewGridMiddlePanel">
<% If zLanguage_list.TotalRecs > 0 Then %>
<table cellspacing="0" data-rowhighlightclass="ewTableHighlightRow" data-rowselectclass="ewTableSelectRow" data-roweditclass="ewTableEditRow" class="ewTable ewTableSeparate">
<%= zLanguage.TableCustomInnerHtml %>
<thead><!-- Table header -->
	<tr class="ewTableHeader">
<%
	zLanguage_list.RenderListOptions()
	zLanguage_list.ListOptions.Render("header", "left")
%>
<% If zLanguage.LanguageName.Visible Then ' LanguageName %>
	<% If zLanguage.SortUrl(zLanguage.LanguageName) = "" Then %>
		<td><%= zLanguage.LanguageName.FldCaption %></td>
	<% Else %>
		<td><div class="ewPointer" onmousedown="ew_Sort(event,'<%= zLanguage.SortUrl(zLanguage.LanguageName) %>',1);">
			<table cellspacing="0" class="ewTableHeaderBtn"><thead><tr><td><%= zLanguage.LanguageName.FldCaption %></td><td style="width: 10px;"><% If zLanguage.LanguageName.Sort = "ASC" Then %><img src="aspximages/sortup.gif" width="10" height="9" border="0"><% ElseIf zLanguage.LanguageName.Sort = "DESC" Then %><img src="aspximages/sortdown.gif" width="10" height="9" border="0"><% End If %></td></tr></thead></table>
		</div></td>
	<% End If %>
<% End If %>
<% If zLanguage.LanguageCode.Visible Then ' LanguageCode %>
	<% If zLanguage.SortUrl(zLanguage.LanguageCode) = "" Then %>
		<td><%= zLanguage.LanguageCode.FldCaption %></td>
	<% Else %>
		<td><div class="ewPointer" onmousedown="ew_Sort(event,'<%= zLanguage.SortUrl(zLanguage.LanguageCode) %>',1);">
			<table cellspacing="0" class="ewTableHeaderBtn"><thead><tr><td><%= zLanguage.LanguageCode.FldCaption %></td><td style="width: 10px;"><% If zLanguage.LanguageCode.Sort = "ASC" Then %><img src="aspximages/sortup.gif" width="10" height="9" border="0"><% ElseIf zLanguage.LanguageCode.Sort = "DESC" Then %><img src="aspximages/sortdown.gif" width="10" height="9" border="0"><% End If %></td></tr></thead></table>
		</div></td>
	<% End If %>
<% End If %>
<% If zLanguage.Description.Visible Then ' Description %>
	<% If zLanguage.SortUrl(zLanguage.Description) = "" Then %>
		<td><%= zLanguage.Description.FldCaption %></td>
	<% Else %>
		<td><div class="ewPointer" onmousedown="ew_Sort(event,'<%= zLanguage.SortUrl(zLanguage.Description) %>',1);">
			<table cellspacing="0" class="ewTableHeaderBtn"><thead><tr><td><%= zLanguage.Description.FldCaption %></td><td style="width: 10px;"><% If zLanguage.Description.Sort = "ASC" Then %><img src="aspximages/sortup.gif" width="10" height="9" border="0"><% ElseIf zLanguage.Description.Sort = "DESC" Then %><img src="aspximages/sortdown.gif" width="10" height="9" border="0"><% End If %></td></tr></thead></table>
		</div></td>
	<% End If %>
<% End If %>
<% If zLanguage.LanguageIcon.Visible Then ' LanguageIcon %>
	<% If zLanguage.SortUrl(zLanguage.LanguageIcon) = "" Then %>
		<td><%= zLanguage.LanguageIcon.FldCaption %></td>
	<% Else %>
		<td><div class="ewPointer" onmousedown="ew_Sort(event,'<%= zLanguage.SortUrl(zLanguage.LanguageIcon) %>',1);">
			<table cellspacing="0" class="ewTableHeaderBtn"><thead><tr><td><%= zLanguage.LanguageIcon.FldCaption %></td><td style="width: 10px;"><% If zLanguage.LanguageIcon.Sort = "ASC" Then %><img src="aspximages/sortup.gif" width="10" height="9" border="0"><% ElseIf zLanguage.LanguageIcon.Sort = "DESC" Then %><img src="aspximages/sortdown.gif" width="10" height="9" border="0"><% End If %></td></tr></thead></table>
		</div></td>
	<% End If %>
<% End If %>
<%
	zLanguage_list.ListOptions.Render("header", "right")
%>
	</tr>
</thead>
<tbody><!-- Table body -->
<%
	If zLanguage.ExportAll AndAlso ew_NotEmpty(zLanguage.Export) Then
		zLanguage_list.StopRec = zLanguage_list.TotalRecs
	Else
		If zLanguage_list.TotalRecs > zLanguage_list.StartRec + zLanguage_list.DisplayRecs - 1 Then ' Check if last page
			zLanguage_list.StopRec = zLanguage_list.StartRec + zLanguage_list.DisplayRecs - 1
		Else
			zLanguage_list.StopRec = zLanguage_list.TotalRecs
		End If
	End If
	If Not (zLanguage_list.Recordset Is Nothing) AndAlso zLanguage_list.Recordset.HasRows Then
		For i As Integer = 1 To zLanguage_list.StartRec - 1
			If zLanguage_list.Recordset.Read() Then
				zLanguage_list.RecCnt += 1
			End If
		Next
	ElseIf Not zLanguage.AllowAddDeleteRow AndAlso zLanguage_list.StopRec = 0 Then
		zLanguage_list.StopRec = zLanguage.GridAddRowCount
	End If

	' Initialize aggregate
	zLanguage.RowType = EW_ROWTYPE_AGGREGATEINIT
	zLanguage.ResetAttrs()
	zLanguage_list.RenderRow()
	zLanguage_list.RowCnt = 0
	Dim EOF As Boolean = False
	While zLanguage_list.RecCnt < zLanguage_list.StopRec
		If zLanguage.CurrentAction <> "gridadd" AndAlso Not EOF Then
			EOF = Not zLanguage_list.Recordset.Read()
		End If
		zLanguage_list.RecCnt = zLanguage_list.RecCnt + 1
		If zLanguage_list.RecCnt >= zLanguage_list.StartRec Then
			zLanguage_list.RowCnt = zLanguage_list.RowCnt + 1
			zLanguage_list.KeyCount = ew_ConvertToInt(zLanguage_list.RowIndex)

			' Init row class and style
			zLanguage.ResetAttrs()
			zLanguage.CssClass = ""
			If zLanguage.CurrentAction = "gridadd" Then
			Else
				zLanguage_list.LoadRowValues(zLanguage_list.Recordset) ' Load row values
			End If
			zLanguage.RowType = EW_ROWTYPE_VIEW ' Render view

			' Row attributes
			ew_SetAttr(zLanguage.RowAttrs, New String(,) {                 
                {"onmouseover", "ew_MouseOver(event, this);"},
                {"onmouseout", "ew_MouseOut(event, this);"},
                {"onclick", "ew_Click(event, this);"}})
			zLanguage_list.RenderRow()
			zLanguage_list.RenderListOptions()
%>
	<tr<%= zLanguage.RowAttributes %>>
<%
	zLanguage_list.ListOptions.Render("body", "left")
%>
	<% If zLanguage.LanguageName.Visible Then ' LanguageName %>
		<td<%= zLanguage.LanguageName.CellAttributes %>>
<div<%= zLanguage.LanguageName.ViewAttributes %>><%= zLanguage.LanguageName.ListViewValue %></div>
<a name="<%= zLanguage_list.PageObjName & "_row_" & zLanguage_list.RowCnt %>" id="<%= zLanguage_list.PageObjName & "_row_" & zLanguage_list.RowCnt %>"></a></td>
	<% End If %>
	<% If zLanguage.LanguageCode.Visible Then ' LanguageCode %>
		<td<%= zLanguage.LanguageCode.CellAttributes %>>
<div<%= zLanguage.LanguageCode.ViewAttributes %>><%= zLanguage.LanguageCode.ListViewValue %></div>
</td>
	<% End If %>
	<% If zLanguage.Description.Visible Then ' Description %>
		<td<%= zLanguage.Description.CellAttributes %>>
<div<%= zLanguage.Description.ViewAttributes %>><%= zLanguage.Description.ListViewValue %></div>
</td>
	<% End If %>
	<% If zLanguage.LanguageIcon.Visible Then ' LanguageIcon %>
		<td<%= zLanguage.LanguageIcon.CellAttributes %>>
<div<%= zLanguage.LanguageIcon.ViewAttributes %>><%= zLanguage.LanguageIcon.ListViewValue %></div>
</td>
	<% End If %>
<%
	zLanguage_list.ListOptions.Render("body", "right")
%>
	</tr>
<%
		End If
	End While
%>
</tbody>
</table>
<% End If %>
</div>
</form>
<% 
If zLanguage_list.Recordset IsNot Nothing Then
	zLanguage_list.Recordset.Close()
	zLanguage_list.Recordset.Dispose()
End If
%>

<% If zLanguage_list.TotalRecs > 0 Then %>
<% If ew_Empty(zLanguage.Export) Then %>
<div class="ewGridLowerPanel">
<%	If Not (zLanguage.CurrentAction = "gridadd" OrElse zLanguage.CurrentAction = "gridedit") Then ' non grid add/edit mode %>
<form name="ewpagerform" id="ewpagerform" class="ewForm">
<table border="0" cellspacing="0" cellpadding="0" class="ewPager">
	<tr>
		<td>
<%
	If zLanguage_list.Pager Is Nothing Then zLanguage_list.Pager = New cPrevNextPager(zLanguage_list.StartRec, zLanguage_list.DisplayRecs, zLanguage_list.TotalRecs)
	If zLanguage_list.Pager.RecordCount > 0 Then
%>
	<table border="0" cellspacing="0" cellpadding="0"><tr><td><span class="aspnetmaker"><%= Language.Phrase("Page") %>&nbsp;</span></td>
<!--first page button-->
	<% If zLanguage_list.Pager.FirstButton.Enabled Then %>
	<td><a href="<%= zLanguage_list.PageUrl %>start=<%= zLanguage_list.Pager.FirstButton.Start %>"><img src="aspximages/first.gif" alt="<%= Language.Phrase("PagerFirst") %>" width="16" height="16" border="0"></a></td>
	<% Else %>
	<td><img src="aspximages/firstdisab.gif" alt="<%= Language.Phrase("PagerFirst") %>" width="16" height="16" border="0"></td>
	<% End If %>
<!--previous page button-->
	<% If zLanguage_list.Pager.PrevButton.Enabled Then %>
	<td><a href="<%= zLanguage_list.PageUrl %>start=<%= zLanguage_list.Pager.PrevButton.Start %>"><img src="aspximages/prev.gif" alt="<%= Language.Phrase("PagerPrevious") %>" width="16" height="16" border="0"></a></td>
	<% Else %>
	<td><img src="aspximages/prevdisab.gif" alt="<%= Language.Phrase("PagerPrevious") %>" width="16" height="16" border="0"></td>
	<% End If %>
<!--current page number-->
	<td><input type="text" name="<%= ew_PageNoName %>" id="<%= ew_PageNoName %>" value="<%= zLanguage_list.Pager.CurrentPage %>" size="4" /></td>
<!--next page button-->
	<% If zLanguage_list.Pager.NextButton.Enabled Then %>
	<td><a href="<%= zLanguage_list.PageUrl %>start=<%= zLanguage_list.Pager.NextButton.Start %>"><img src="aspximages/next.gif" alt="<%= Language.Phrase("PagerNext") %>" width="16" height="16" border="0"></a></td>
	<% Else %>
	<td><img src="aspximages/nextdisab.gif" alt="<%= Language.Phrase("PagerNext") %>" width="16" height="16" border="0"></td>
	<% End If %>
<!--last page button-->
	<% If zLanguage_list.Pager.LastButton.Enabled Then %>
	<td><a href="<%= zLanguage_list.PageUrl %>start=<%= zLanguage_list.Pager.LastButton.Start %>"><img src="aspximages/last.gif" alt="<%= Language.Phrase("PagerLast") %>" width="16" height="16" border="0"></a></td>	
	<% Else %>
	<td><img src="aspximages/lastdisab.gif" alt="<%= Language.Phrase("PagerLast") %>" width="16" height="16" border="0"></td>
	<% End If %>
	<td><span class="aspnetmaker">&nbsp;<%= Language.Phrase("Of") %>&nbsp;<%= zLanguage_list.Pager.PageCount %></span></td>
	</tr></table>
	</td>	
	<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>
	<td>
	<span class="aspnetmaker"><%= Language.Phrase("Record") %>&nbsp;<%= zLanguage_list.Pager.FromIndex %>&nbsp;<%= Language.Phrase("To") %>&nbsp;<%= zLanguage_list.Pager.ToIndex %>&nbsp;<%= Language.Phrase("Of") %>&nbsp;<%= zLanguage_list.Pager.RecordCount %></span>
<%
	Else
		If Security.CanList Then
			If zLanguage_list.SearchWhere = "0=101" Then
%>
	<span class="aspnetmaker"><%= Language.Phrase("EnterSearchCriteria") %></span>
	<% Else %>
	<span class="aspnetmaker"><%= Language.Phrase("NoRecord") %></span>
	<% End If %>
		<% Else %>
	<span class="aspnetmaker"><%= Language.Phrase("NoPermission") %></span>
	<% End If %>
	<% End If %>
		</td>
<% If zLanguage_list.TotalRecs > 0 Then %>
		<td>&nbsp;&nbsp;&nbsp;&nbsp;</td>
		<td><table border="0" cellspacing="0" cellpadding="0"><tr><td><%= Language.Phrase("RecordsPerPage") %>&nbsp;</td><td>
<input type="hidden" id="t" name="t" value="zLanguage" />
<select name="<%= ew_RecPerPage %>" id="<%= ew_RecPerPage %>" onchange="this.form.submit();" class="aspnetmaker">
<option value="20"<% If zLanguage_list.DisplayRecs = 20 Then Response.Write(" selected=""selected""") %>>20</option>
<option value="50"<% If zLanguage_list.DisplayRecs = 50 Then Response.Write(" selected=""selected""") %>>50</option>
<option value="100"<% If zLanguage_list.DisplayRecs = 100 Then Response.Write(" selected=""selected""") %>>100</option>
</select></td></tr></table>
		</td>
<% End If %>
	</tr>
</table>
</form>
<% End If %>
<div class="aspnetmaker">
<% If Security.CanAdd Then %>
<a class="ewGridLink" href="<%= zLanguage_list.AddUrl %>"><%= Language.Phrase("AddLink") %></a>&nbsp;&nbsp;
<% End If %>
</div>
</div>
<% End If %>
<% End If %>
</td></tr></table>
<% If zLanguage.Export = "" AndAlso zLanguage.CurrentAction = "" Then %>
<% End If %>
<%
zLanguage_list.ShowPageFooter()
If ew_Empty(zLanguage.Export) Then
%>
<script language="JavaScript" type="text/javascript">
<!--
// Write your table-specific startup script here
// document.write("page loaded");
//-->
</script>
<% End If %>
</asp:Content>
