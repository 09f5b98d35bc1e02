' Renders a folder-and-image browser as a five-column HTML table of thumbnails, once a security
' check has let the user through. Rows in tbl_Images form a tree: TypeID 0 marks a folder, TypeID
' 1 an image, and each row's LinkedID holds its parent folder's LevelID. The current folder lives
' in hidden fields across postbacks. hdnLevelID is the folder being listed, and hdnPrevList and
' hdnLinkList are comma-separated stacks of folder names and level IDs that Show_ImagesFromDB pops
' when hdnDir is "-1". A postback with hdnDelete set to "1" first deletes the row in hdnImageID,
' recursing through folders, and then the listing is rebuilt.
Imports AlreRen.belroLor.Library

Public Class ImageListing
    Inherits System.Web.UI.Page
    Protected WithEvents plhTable As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents hdnCategoryID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTypeID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMode As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDelete As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnImageID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnLinkedID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnLevelID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnPrevName As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDir As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnPrevList As System.Web.UI.HtmlControls.HtmlInputHidden
    Public oGlobalSettings As GlobalSettings = New GlobalSettings()
    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings must stay declared above the
    ''' fields that read from it.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.ConnectionString
    Dim intRegion As Integer = oGlobalSettings.Region
    ''' <summary>
    ''' Shared by all query methods; each one overwrites it before use, including the recursive
    ''' DeleteAllFromFolder.
    ''' </summary>
    Dim strSQL As String
    Protected WithEvents hdnLinkList As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnLinkID As System.Web.UI.HtmlControls.HtmlInputHidden
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Created anew on every request in Page_Load; Show_ImagesFromDB appends rows to it, so it must
    ''' exist before that call.
    ''' </summary>
    Dim tblImages As System.Web.UI.HtmlControls.HtmlTable


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim oSecurity As New SecurityCheck()
        oSecurity.ConnectionString() = strConnect
        If oSecurity.RunCheck = False Then
            ' Response.Redirect with one argument ends the response by default, so the listing is
            ' not built for a denied user.
            Response.Redirect("../../denied.aspx")
        End If

        If Page.IsPostBack = False Then
            ' Level 0 is the root, so the first request lists the top-level folders and images.
            hdnLevelID.Value = 0
        Else
            If hdnDelete.Value = "1" Then
                DeleteImage()
                ' The flag round-trips in its hidden field, so it is cleared to keep a later
                ' postback, such as navigation, from deleting again.
                hdnDelete.Value = ""
            End If
        End If

        tblImages = New System.Web.UI.HtmlControls.HtmlTable
        tblImages.CellPadding = "10"
        tblImages.CellSpacing = "10"
        tblImages.Width = "100%"
        tblImages.Border = "0"

        ' Runs after any delete, so the rebuilt table no longer shows removed rows.
        Show_ImagesFromDB()

        Me.plhTable.Controls.Add(Me.tblImages)

    End Sub
    Sub DeleteImage()
        ' Stays -1 when no row matches hdnImageID.
        Dim intType As Integer = -1

        strSQL = "Select TypeID, LevelID From tbl_Images Where ImageID = @ImageID"
        Dim oData As Microsoft.Practices.EnterpriseLibrary.Data.Database
        oData = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim oCmd As System.Data.Common.DbCommand = oData.GetSqlStringCommand(strSQL)
        oData.AddInParameter(oCmd, "@ImageID", DbType.Int32, hdnImageID.Value)
        Dim oRst As SqlClient.SqlDataReader
        oRst = oData.ExecuteReader(oCmd)
        If oRst.Read Then
            intType = oRst("TypeID")
        End If
        oRst.Close()
        oRst = Nothing

        ' Only an image row is deleted on its own; any other TypeID, including -1, takes the
        ' recursive folder path.
        If intType = 1 Then
            strSQL = "Delete From tbl_Images Where ImageID = @ImageID"
            oCmd = oData.GetSqlStringCommand(strSQL)
            oData.AddInParameter(oCmd, "@ImageID", DbType.Int32, hdnImageID.Value)
            oData.ExecuteNonQuery(oCmd)
        Else
            DeleteAllFromFolder(hdnImageID.Value)
        End If
    End Sub
    Sub DeleteAllFromFolder(ByVal FolderID As Integer)
        Dim strDel As String
        ' The subquery turns the folder's ImageID into its LevelID, which is what its children
        ' carry in LinkedID.
        strSQL = "Select TypeID, ImageID From tbl_Images  Where LinkedID = (Select LevelID From tbl_Images Where ImageID = " & FolderID & ")"
        Dim oData As Microsoft.Practices.EnterpriseLibrary.Data.Database
        oData = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim oRst As SqlClient.SqlDataReader
        oRst = oData.ExecuteReader(CommandType.Text, strSQL)
        While oRst.Read
            ' Only subfolders recurse, so the deepest folders are emptied first; images directly
            ' in this folder are removed by the batch delete below.
            If oRst("TypeID") = 0 Then
                DeleteAllFromFolder(oRst("ImageID"))
            End If
        End While
        ' The child delete must come first because its subquery reads the folder's own row;
        ' removing the folder row first would leave the children in the table.
        strDel = "Delete From tbl_Images Where LinkedID = (Select LevelID From tbl_Images Where ImageID = " & FolderID & ")" _
        & ";Delete From tbl_Images Where ImageID = " & FolderID
        oData.ExecuteNonQuery(CommandType.Text, strDel)
        oRst.Close()
        oRst = Nothing
    End Sub


    Sub Show_ImagesFromDB()
        Dim intCount As Integer = 0
        Dim intCellSize As Integer = 45
        Dim strOnClick As String
        Dim strTipTitle As String
        Dim oImage As System.Web.UI.HtmlControls.HtmlImage
        Dim imgNameL As System.Web.UI.WebControls.Label
        Dim imgTitleL As System.Web.UI.WebControls.Label
        Dim strTitleL As String
        Dim intType As Integer = 0
        Dim intWidth As Integer, intHeight As Integer

        Dim oFormat As DateFormatTools = New DateFormatTools(strConnect)
        oFormat.Region = intRegion
        ' Read from the raw form post; a missing or non-numeric value gives 0, which means no
        ' content-type filter.
        intType = If(IsNumeric(Request.Form("hdnTypeID")), CInt(Request.Form("hdnTypeID")), 0)
        If hdnPrevList.Value <> "" Then
            ' Going up a level pops both stacks. For example, PrevList "Photos,Trips" and LinkList
            ' "0,5" give PrevName "Trips" and LevelID "5", leaving "Photos" and "0".
            If hdnDir.Value = "-1" Then
                Dim strArr() As String = Split(hdnPrevList.Value, ",")
                hdnPrevName.Value = strArr(UBound(strArr))
                hdnPrevList.Value = Left(hdnPrevList.Value, InStrRev(hdnPrevList.Value, ",") - 1)
                strArr = Split(hdnLinkList.Value, ",")
                hdnLevelID.Value = strArr(UBound(strArr))
                hdnLinkList.Value = Left(hdnLinkList.Value, InStrRev(hdnLinkList.Value, ",") - 1)
                hdnDir.Value = ""
                Dim litCtrl As New System.Web.UI.LiteralControl
                ' The name is HTML-encoded and then JavaScript-encoded with quotes, so the parent
                ' frame shows it as text.
                litCtrl.Text = "<script>parent.document.getElementById(""FolderName"").innerHTML = " & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.HtmlEncode(hdnPrevName.Value), True) & ";</script>"
                Me.Page.Controls.Add(litCtrl)

            End If
        Else
            Dim litCtrl As New System.Web.UI.LiteralControl
            ' With an empty name stack the label is the root; the JavaScript literal '\\' is a
            ' single backslash.
            litCtrl.Text = "<script>parent.document.getElementById(""FolderName"").innerHTML = '\\';</script>"
            Me.Page.Controls.Add(litCtrl)
        End If

        ' Folders and images under the same LevelID are combined in one result through the UNION.
        strSQL = "SELECT LevelID, LinkedID, TypeID, Title, ImageID, ImageName, ImageSize, ImageWidth, ImageHeight, DateEntered, LastUpdated " & _
                "FROM tbl_Images " & _
                "WHERE TypeID = 0 " & _
                "AND LinkedID = @LevelID"
        strSQL &= " UNION Select LevelID, LinkedID, TypeID, Title, ImageID, ImageName, ImageSize, ImageWidth, ImageHeight, DateEntered, LastUpdated " & _
                    "From tbl_Images " & _
                    "WHERE TypeID = 1 " & _
                    "AND LinkedID = @LevelID"

        ' The clause is appended after the second SELECT, so it filters only the image branch;
        ' folders are listed whether published or not.
        If Request.QueryString("vmode") = "" Then
            strSQL &= " And Publish = 1"
        End If

        Dim strType As String
        Select Case intType
            Case 1 : strType = "'image/jpeg'"
            Case 2 : strType = "'image/gif'"
            Case 3 : strType = "'image/png'"
            ' 1, 2 and 3 pick one type. Any other nonzero value, such as 4, allows all three
            ' types, while 0 skips the filter entirely.
            Case Else : strType = "'image/jpeg', 'image/gif', 'image/png'"
        End Select

        If intType <> 0 Then
            strSQL &= " And ContentType IN (" & strType & ")"
        End If

        ' ORDER BY applies to the whole union, so folders (TypeID 0) come before images, each
        ' group sorted by title.
        strSQL &= " Order By TypeID, Title"

        Dim oData As Microsoft.Practices.EnterpriseLibrary.Data.Database
        Dim oRst As SqlClient.SqlDataReader
        oData = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim oCmd As System.Data.Common.DbCommand = oData.GetSqlStringCommand(strSQL)
        oData.AddInParameter(oCmd, "@LevelID", DbType.Int32, hdnLevelID.Value)
        oRst = oData.ExecuteReader(oCmd)

        While oRst.Read
            ' intCount cycles through 0 to 4, giving five cells per table row.
            If intCount > 4 Then
                intCount = 0
            End If
            strOnClick = "cmdSelectedImage(this, " & oRst("TypeID") & ", " & oRst("ImageID") & ", " & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(oRst("ImageName")), True) & ");"
            If Not IsDBNull(oRst("ImageWidth")) Then
                intWidth = oRst("ImageWidth")
            End If
            If Not IsDBNull(oRst("ImageHeight")) Then
                intHeight = oRst("ImageHeight")
            End If
            oImage = New System.Web.UI.HtmlControls.HtmlImage
            oImage.Align = "center"
            ' Fits the larger side to 45 px while keeping the aspect ratio. For example, 90x60
            ' becomes 45x30 and 100x300 becomes 15x45.
            If intWidth > intCellSize Or intHeight > intCellSize Then
                If intWidth > intHeight Then
                    intHeight = intHeight * (intCellSize / intWidth)
                    intWidth = intCellSize
                Else
                    intWidth = intWidth * (intCellSize / intHeight)
                    intHeight = intCellSize
                End If
            End If
            If oRst("TypeID") = 1 Then
                If Not IsDBNull(oRst("ImageName")) Then
                    oImage.Width = intWidth
                    oImage.Height = intHeight
                    oImage.Align = "center"
                    ' The stream is requested at cell width, while the element's Width and Height
                    ' carry the scaled size computed above.
                    oImage.Src = "getimagestream.aspx?ImageID=" & oRst("ImageID") & "&iWidth=" & intCellSize
                Else
                    oImage.Align = "center"
                    oImage.Src = "../../images/image.png"
                End If
            Else
                oImage.Align = "center"
                oImage.Src = "../../images/folder.png"
                imgNameL = New System.Web.UI.WebControls.Label
                imgNameL.CssClass = "style1"
                imgNameL.Attributes("style") = "font-size:7pt"
                ' Folder captions show at most 7 characters, with "..." added when the title is
                ' longer.
                imgNameL.Text = System.Web.HttpUtility.HtmlEncode(Mid(oRst("Title"), 1, 7))
                If Len(oRst("Title")) > 7 Then
                    imgNameL.Text = "<br>" & imgNameL.Text & "..."
                Else
                    imgNameL.Text = "<br>" & imgNameL.Text
                End If
            End If

            imgTitleL = New System.Web.UI.WebControls.Label
            imgTitleL.CssClass = "style1"
            strTitleL = oRst("Title")
            imgTitleL.Text = "<br>" & System.Web.HttpUtility.HtmlEncode(Left(strTitleL, 12))
            If Len(strTitleL) > 12 Then
                imgTitleL.Text &= " ... "
            End If

            If oRst("TypeID") = 1 Then
                strTipTitle = "ImageID: " & oRst("ImageID") & vbCrLf
                strTipTitle = strTipTitle & "Title: " & oRst("Title") & vbCrLf
                If Not IsDBNull(oRst("ImageName")) Then
                    ' Size is in bytes, shown in KB through CInt, so 51200 shows as 50 KB.
                    strTipTitle &= "Filename: " & oRst("ImageName") & vbCrLf & _
                    "Size: " & CInt(oRst("ImageSize") / 1024) & " KB" & vbCrLf
                End If
                strTipTitle &= "Created: " & oFormat.DisplayShortFormat(oRst("DateEntered"), True) & vbCrLf & _
                "Modified: " & oFormat.DisplayShortFormat(oRst("LastUpdated"), True)
            Else
                strTipTitle = "FolderID: " & oRst("LevelID") & vbCrLf
                strTipTitle = strTipTitle & "Title: " & oRst("Title") & vbCrLf & _
                "Created: " & oFormat.DisplayShortFormat(oRst("DateEntered"), True) & vbCrLf & _
                "Modified: " & oFormat.DisplayShortFormat(oRst("LastUpdated"), True)
            End If


            ' A new row starts whenever the cycle returns to 0.
            If intCount = 0 Then
                tblImages.Rows.Add(New System.Web.UI.HtmlControls.HtmlTableRow)
            End If

            tblImages.Rows(tblImages.Rows.Count - 1).Cells.Add(New System.Web.UI.HtmlControls.HtmlTableCell)
            ' Cells are added in order, so index intCount is the cell just appended to the last
            ' row.
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Align = "center"
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).VAlign = "middle"
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Attributes.Add("style", "width:" & intCellSize & "px;height:" & intCellSize & "px;border-width:1px;border-style:solid;border-color:#CCCCCC;")
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Width = intCellSize
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Height = intCellSize
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Attributes.Add("title", strTipTitle)
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Attributes.Add("onclick", strOnClick)
            ' Emits a client-side CmdDelete call with the row's ID, type and JavaScript-encoded
            ' title.
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Attributes.Add("onkeydown", "CmdDelete(" & oRst("ImageID") & ", " & oRst("TypeID") & ", " & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(oRst("Title")), True) & ");")
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Controls.Add(oImage)

            If oRst("TypeID") = 0 Then
                ' Double-clicking a folder emits CmdChangeFolder with its LevelID and parent
                ' LinkedID, which drives navigation into it.
                tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Attributes("ondblclick") = "CmdChangeFolder(" & oRst("LevelID") & ", " & oRst("LinkedID") & ", " & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(oRst("Title")), True) & ")"
                tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Controls.Add(imgNameL)
            End If
            intCount = intCount + 1
        End While


        Dim lblImg As System.Web.UI.WebControls.Label
        lblImg = New System.Web.UI.WebControls.Label
        lblImg.CssClass = "style1"
        lblImg.Text = "&nbsp;"
        ' After the loop, intCount is the number of cells in the last row. For 1 to 3, one filler
        ' cell spans the rest, for example 2 cells get a filler with colspan 3. At 0 no row
        ' exists, so nothing is added.
        If intCount < 4 And intCount > 0 Then
            tblImages.Rows(tblImages.Rows.Count - 1).Cells.Add(New System.Web.UI.HtmlControls.HtmlTableCell)
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Align = "center"
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).VAlign = "middle"
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).ColSpan = 5 - intCount
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Height = intCellSize
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Controls.Add(lblImg)
        ElseIf intCount = 4 Then
            tblImages.Rows(tblImages.Rows.Count - 1).Cells.Add(New System.Web.UI.HtmlControls.HtmlTableCell)
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Align = "center"
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).VAlign = "middle"
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Width = intCellSize
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Height = intCellSize
            tblImages.Rows(tblImages.Rows.Count - 1).Cells(intCount).Controls.Add(lblImg)
        End If

        oRst.Close()
        oRst = Nothing
    End Sub

End Class
