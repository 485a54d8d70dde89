<%@ Control Language="VB" %>
<div class="ewMenu">
<a href="zLanguagelist.aspx">Language</a>&nbsp;&nbsp;
<a href="UploadFileslist.aspx">Upload Files</a>&nbsp;&nbsp;
<a href="UserLevelPermissionslist.aspx">User Level Permissions</a>
</div>
