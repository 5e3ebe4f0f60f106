Imports System.Text
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports POSInventoryPOROModule
Imports System.Web.UI
Imports System.Web

Partial Public Class Inventory_SearchMaterials
    Inherits System.Web.UI.Page

#Region " Global constant "

    ''' <summary>
    ''' Utility paired with objCnn for the local database. Page_Load opens the connection on every
    ''' request and Page_Unload closes it.
    ''' </summary>
    Private objDB As CDBUtil = New CDBUtil
    Private objCnn As MySqlConnection = New MySqlConnection
    ''' <summary>
    ''' Per-request document state. A new instance is created in Page_Load and filled by the first
    ''' LoadNewDocument overload. It is used when the query string has no "from" key.
    ''' </summary>
    Private docData As POSInventoryPOROModule.Document_Data
    ''' <summary>
    ''' Template counterpart of docData. It is used whenever the query string carries a "from" key,
    ''' and is filled by the second LoadNewDocument overload.
    ''' </summary>
    Private docDataTemplate As POSInventoryPOROModule.DocumentTemplate_Data
    ''' <summary>
    ''' Inventory module that answers every material, group and department query on this page.
    ''' Page_Load builds it against either the local connection or the HQ connection, so everything
    ''' after that works against whichever database it was given.
    ''' </summary>
    Private objInv As POSInventoryPOROModule.POSInventoryPOROModule
    Private ListLangData As List(Of pRoMiSeLanguage.Language_Data) = New List(Of pRoMiSeLanguage.Language_Data)
    ''' <summary>
    ''' Default inventory ID, used until the query string replaces it.
    ''' </summary>
    Private InvId As Integer = 1
    Private langID As Integer = 2
    Private staffID As Integer = 2
    Private staffRoleID As Integer = 2
    Private documentID As Integer = 0
    Private documentShopID As Integer = 0
    ''' <summary>
    ''' Name of the page that opened this search. Links and scripts build "./" &amp; requestFormID
    ''' &amp; ".aspx" from it, so it must match an existing page name.
    ''' </summary>
    Private requestFormID As String = 0
    Private documentTypeID As Integer = 0
    Private RequestDocumentTypeID As Integer = 0
    ''' <summary>
    ''' Keeps 3 unless the query string supplies a numeric TranferDocumentTypeID. The value is
    ''' forwarded in pms_url.
    ''' </summary>
    Private TranferDocumentTypeID As Integer = 3
    ''' <summary>
    ''' 0 means the local database is used. 1 means certain document types try the HQ database
    ''' first. Page_Load recomputes it from InvenID.
    ''' </summary>
    Private headHQOrBranch As Integer = 0
    ''' <summary>
    ''' Query-string tail that is appended to every outgoing URL, so the next page gets the same
    ''' language, staff, role, document-type and inventory context.
    ''' </summary>
    Private pms_url As String = ""
    ''' <summary>
    ''' Column headings for the results table, loaded by SetLanguage and written by ShowReport.
    ''' </summary>
    Private lh1 As String = ""
    Private lh2 As String = ""

    ''' <summary>
    ''' Second utility and connection used only when the HQ database is reached. objCnnHQ is created
    ''' up front so Page_Unload can call Close on it even when no HQ connection was opened.
    ''' </summary>
    Private objDBHQ As CDBUtil = New CDBUtil
    Private objCnnHQ As MySqlConnection = New MySqlConnection
    Private IPServer As String = ""
    Private DBName As String = ""
    ''' <summary>
    ''' Starts True so that pages which never try HQ proceed normally. It is set False only when the
    ''' HQ ping fails or throws. Page_Load and every event handler stop early when it is False.
    ''' </summary>
    Private checkConHQ As Boolean = True
    ''' <summary>
    ''' Localized message texts filled by SetLanguage. Only msgCheckHQ is shown on this page, after
    ''' an HQ connection exception.
    ''' </summary>
    Private msgSave As String = ""
    Private msgApprove As String = ""
    Private msgCancel As String = ""
    Private msgDelete As String = ""
    Private msgCheckHQ As String = ""
    ''' <summary>
    ''' Values sent as the Action parameter to the requesting page. Only LoadNewDocument is used in
    ''' this file.
    ''' </summary>
    Public Enum ActionForm
        LoadOldDocument = 1
        LoadNewDocument = 2
    End Enum

#End Region

#Region " Page Event "

    ''' <summary>
    ''' Runs on every request. It reads the context from the query string, builds pms_url and picks
    ''' the database for objInv. On the first visit it loads the document plus the group and
    ''' department lists. On a pager postback it redoes the last search so the chosen page is
    ''' rendered.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        objCnn = objDB.EstablishConnection()
        Dim result As String = ""
        Dim ShopDefaultList As List(Of ClsWebInventory.Shop_Data)

        ' These four values are assigned without a numeric check, so they rely on the caller
        ' sending integers.
        If Request.QueryString("LangID") IsNot Nothing Then langID = Request.QueryString("LangID")
        If Request.QueryString("StaffID") IsNot Nothing Then staffID = Request.QueryString("StaffID")
        If Request.QueryString("StaffRoleID") IsNot Nothing Then staffRoleID = Request.QueryString("StaffRoleID")
        If Request.QueryString("headHQOrBranch") IsNot Nothing Then headHQOrBranch = Request.QueryString("headHQOrBranch")
        If IsNumeric(Request.QueryString("InventoryID")) Then InvId = CInt(Request.QueryString("InventoryID"))

        ShopDefaultList = New List(Of ClsWebInventory.Shop_Data)
        ' Loads the default inventory shops for the staff role into ShopDefaultList. The list is
        ' not read again in this method.
        ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, ShopDefaultList, result)

        ' InvenID replaces any value taken from InventoryID above. It also decides the mode:
        ' InvenID 1 gives headHQOrBranch 0 (local), and any other value gives 1.
        InvId = Request.QueryString("InvenID")
        If Request.QueryString("InvenID") = 1 Then
            headHQOrBranch = 0
        Else
            headHQOrBranch = 1
        End If
        requestFormID = Request.QueryString("requestFormID")
        If IsNumeric(Request.QueryString("documentTypeID")) Then documentTypeID = Request.QueryString("documentTypeID")
        If IsNumeric(Request.QueryString("RequestDocumentTypeID")) Then RequestDocumentTypeID = Request.QueryString("RequestDocumentTypeID")
        If IsNumeric(Request.QueryString("TranferDocumentTypeID")) Then TranferDocumentTypeID = Request.QueryString("TranferDocumentTypeID")
        If IsNumeric(Request.QueryString("DocumentShopID")) Then documentShopID = Request.QueryString("DocumentShopID")
        If IsNumeric(Request.QueryString("DocumentID")) Then documentID = Request.QueryString("DocumentID")

        ' Example: LangID=1, StaffID=5 and InvenID=3 give "&LangID=1&StaffID=5&...&InvenID=3". The
        ' optional from, batch and InventoryID keys are appended only when present, so the target
        ' page can tell template requests from document requests.
        pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&headHQOrBranch=" & headHQOrBranch & "&DocumentTypeID=" & documentTypeID & "&RequestDocumentTypeID=" & RequestDocumentTypeID & "&TranferDocumentTypeID=" & TranferDocumentTypeID & "&InvenID=" & Request.QueryString("InvenID")
        If Request.QueryString("from") IsNot Nothing Then pms_url &= "&from=" & Request.QueryString("from")
        If Request.QueryString("DocumentBatchShopID") IsNot Nothing Then pms_url &= "&DocumentBatchShopID=" & Request.QueryString("DocumentBatchShopID")
        If Request.QueryString("DocumentBatchID") IsNot Nothing Then pms_url &= "&DocumentBatchID=" & Request.QueryString("DocumentBatchID")
        If Request.QueryString("InventoryID") IsNot Nothing Then pms_url &= "&InventoryID=" & Request.QueryString("InventoryID")
        ' Must run before any code that shows msgCheckHQ or renders the table headings, because
        ' those texts are empty until it fills them.
        Call SetLanguage()

        docData = New POSInventoryPOROModule.Document_Data
        docDataTemplate = New POSInventoryPOROModule.DocumentTemplate_Data

        ' Only mode 1 with document type 17 or 1002 tries to reach HQ. All other combinations
        ' build objInv on the local connection.
        If headHQOrBranch = 1 Then
            Dim vTable As New DataTable
            Dim url As String = ""
            ' Fallback URL for sending the opener back to the requesting page as a new document
            ' when HQ cannot be reached.
            url = "./" & requestFormID & ".aspx?Action=" & ActionForm.LoadNewDocument & pms_url
            Dim List_shopIPConection As List(Of ClsWebInventory.IPConnection_Data) = New List(Of ClsWebInventory.IPConnection_Data)()

            Select Case documentTypeID
                Case 17, 1002
                    Dim OnlineMode As Integer = 0
                    List_shopIPConection = ClsWebInventory.Shops.GetIPConnection(objDB, objCnn, 1, result)
                    ' When request online mode is 1, the first IP-connection entry supplies the HQ
                    ' server and database. Otherwise they come from the DBName and DBServer app
                    ' settings. Item(0) assumes that list has at least one entry.
                    OnlineMode = ClsWebInventory.Documents.CheckRequestOnlineMode(objDB, objCnn, 17)
                    If OnlineMode = 1 Then
                        DBName = List_shopIPConection.Item(0).DatabaseName
                        IPServer = List_shopIPConection.Item(0).IPConnection
                    Else
                        DBName = System.Configuration.ConfigurationSettings.AppSettings("DBName")
                        IPServer = System.Configuration.ConfigurationSettings.AppSettings("DBServer")
                    End If

                    If DBName <> "" And IPServer <> "" Then
                        Try
                            ' The host is pinged first, so an unreachable server is handled
                            ' without waiting on a database connect.
                            If ClsWebInventory.Shops.PingHost(IPServer) Then
                                objCnnHQ = objDBHQ.EstablishConnection(IPServer, DBName)
                                objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDBHQ, objCnnHQ, staffID, InvId, langID)
                                checkConHQ = True
                            Else
                                ' HQ is not reachable. The search panel is hidden, and a startup
                                ' script makes the opener load the fallback URL with this
                                ' document's IDs and then closes this window.
                                condition.Visible = False
                                checkConHQ = False
                                Dim scriptString As String = ""
                                scriptString = OpenerNavigateScript(url & "&DocumentID=" & Request.QueryString("DocumentID") & "&DocumentShopID=" & Request.QueryString("DocumentShopID"))
                                Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", scriptString, True)
                            End If
                        Catch ex As Exception
                            condition.Visible = False
                            checkConHQ = False
                            msgResponse.Text = msgCheckHQ
                            Dim scriptString As String = ""
                            scriptString = OpenerNavigateScript(url & "&DocumentID=" & Request.QueryString("DocumentID") & "&DocumentShopID=" & Request.QueryString("DocumentShopID"))
                            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", scriptString, True)
                        End Try
                    End If

                Case Else
                    objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
            End Select
        Else
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)
        End If

        ' Everything below needs objInv. The event handlers that run after Page_Load repeat this
        ' check because leaving Page_Load does not stop them.
        If checkConHQ = False Then
            Exit Sub
        End If

        btnAddMultiMaterials.Visible = True
        ' Adding several materials at once is not offered when the search was opened from the
        ' DocumentTemplate page.
        If requestFormID = "DocumentTemplate" Then
            btnAddMultiMaterials.Visible = False
        End If
        ' On the first visit, the document or template must be loaded before the groups. The
        ' department load then selects the first department and runs the initial search with it.
        If Not Page.IsPostBack Then
            If Request.QueryString("from") Is Nothing Then
                LoadNewDocument(documentShopID, documentID, result)
                LoadMaterialGroup(docData)
                LoadMeterialDept(docData, ddlMaterialGroup.SelectedValue)
            Else
                LoadNewDocument(documentShopID, documentID, result, docDataTemplate)
                LoadMaterialGroup(docDataTemplate)
                LoadMeterialDept(docDataTemplate, ddlMaterialGroup.SelectedValue)
            End If

        End If

        ' A numeric ddlDisplay field is posted by the pager select that ShowReport generates,
        ' whose onchange submits the form. The search that produced the current table is run
        ' again: a stored SearchCode means a code or name search, and otherwise a group and
        ' department search. An event handler that runs later in the same request overwrites
        ' responseText with its own result.
        If Not Request.Form("ddlDisplay") Is Nothing AndAlso IsNumeric(Request.Form("ddlDisplay")) Then
            If ViewState("SearchCode") IsNot Nothing Then
                If Request.QueryString("from") Is Nothing Then
                    SearchMaterialByCodeAndName(docData, ViewState("SearchCode"))
                Else
                    SearchMaterialByCodeAndName(docDataTemplate, ViewState("SearchCode"))
                End If
            ElseIf Request.QueryString("from") Is Nothing Then
                SearchMeterialByGroupAndDept(docData, CInt(ddlMaterialDept.SelectedValue))
            Else
                SearchMeterialByGroupAndDept(docDataTemplate, CInt(ddlMaterialDept.SelectedValue))
            End If

        End If


    End Sub

#End Region

#Region " Function "

    ''' <summary>
    ''' Builds the client script that points the opener window at target and closes this popup. The
    ''' target is JavaScript-string encoded so quotes in material codes or query values cannot end
    ''' the quoted string.
    ''' </summary>
    Private Function OpenerNavigateScript(ByVal target As String) As String
        Return "window.parent.opener.document.location.href='" & HttpUtility.JavaScriptStringEncode(target) & "';window.close();"
    End Function

    ''' <summary>
    ''' Fills the labels, buttons, radio items, table headings and message fields from
    ''' Resources\Language02.xml in the selected language. Entries are read by position within each
    ''' section, so the XML order must match these indexes. Any exception, including a short
    ''' section, is swallowed, so the assignments from that point on keep their previous values.
    ''' </summary>
    Sub SetLanguage()
        Try
            Dim FeatureID As Integer = 0            ' Feature code Number

            Dim XmlFile As String = ""
            Dim XmlPath As String = ""

            XmlFile = "Language02.xml"
            XmlPath = Request.PhysicalApplicationPath
            XmlPath += "\Resources\"
            XmlPath += XmlFile

            ' Load Product & Service Management
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10009, 1, -1, langID, XmlPath)
            btnAddMultiMaterials.InnerText = ListLangData(0).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10009, 2, -1, langID, XmlPath)
            ' lb1 and btnSearch intentionally share the first entry of this section.
            lb1.Text = ListLangData(0).Lang
            btnSearch.InnerText = ListLangData(0).Lang
            lb2.Text = ListLangData(1).Lang
            lb3.Text = ListLangData(2).Lang
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            RdoSearch.Items(0).Text = ListLangData(5).Lang
            RdoSearch.Items(1).Text = ListLangData(6).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10009, 3, -1, langID, XmlPath)
            lh1 = ListLangData(0).Lang
            lh2 = ListLangData(1).Lang
            ' End Load Product & Service Management


            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10005, 5, -1, langID, XmlPath)
            msgSave = ListLangData(0).Lang
            msgApprove = ListLangData(1).Lang
            msgCancel = ListLangData(2).Lang
            msgDelete = ListLangData(3).Lang
            msgCheckHQ = ListLangData(4).Lang
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Show Report
    ''' </summary>
    ''' <param name="objData"></param>
    ''' <remarks></remarks>
    Sub ShowReport(ByVal objData As List(Of ListMaterialDetail_Data))
        ' Page number requested by the pager, 1-based. It is 1 when no ddlDisplay field was
        ' posted.
        Dim ddlDisplay As Integer
        Dim temp As String = ""
        Dim pageString As String = ""

        Dim rowCount As Integer = 0
        Dim pageCount As Integer = 0
        Dim recordPerPage As Integer = 50
        Dim curPage As Integer = 0
        Dim startPage As Integer = 0
        Dim endPage As Integer = 0
        Dim totalRecord As Integer = 0
        Dim i As Integer

        Dim url_Action As String = ""
        Dim sumTotal As Double = 0
        Dim sumQty As Double = 0
        Dim sumNue As Double = 0
        Dim sumPut As Double = 0
        Dim sumPick As Double = 0
        Dim sumOnPick As Double = 0
        Dim sumSaReq As Double = 0
        Dim sumSaAllo As Double = 0
        Dim sumInTran As Double = 0
        Dim sumPrior As Double = 0
        Dim sumBal As Double = 0
        Dim j As Integer = 0

        If Request.Form("ddlDisplay") Is Nothing Then
            ddlDisplay = 1
        ElseIf IsNumeric(Request.Form("ddlDisplay")) Then
            ddlDisplay = Request.Form("ddlDisplay")
        ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
            ddlDisplay = Request.QueryString("ddlDisplay")
        End If

        recordPerPage = 50
        rowCount = 0
        pageCount = 0
        curPage = 0
        startPage = 0
        endPage = 0
        totalRecord = 0
        ' Base URL for each result link. selMaterial=1 and ModeEdit=1 are passed to the requesting
        ' page along with the LoadNewDocument action.
        url_Action = "./" & requestFormID & ".aspx?selMaterial=1&ModeEdit=1&Action=" & ActionForm.LoadNewDocument & pms_url
        temp = ""
        Dim bg As Integer = 0
        'creating lists table
        Dim strList As New StringBuilder
        strList.Append("<table class=""adminlist"" cellspacing""1"">")
        strList.Append("<thead>")
        strList.Append("<tr style=""height:30px;"">")
        strList.Append("<th style=""width:5%;"">#</th>")
        strList.Append("<th nowrap=""nowrap"" style=""width:20%;"">" & lh1 & "</th>")
        strList.Append(" <th nowrap=""nowrap"">" & lh2 & "</th>")
        strList.Append("</tr>")
        strList.Append("</thead>")
        strList.Append("<tbody>")

        ' Paging runs only when there are results. With an empty list, pageCount stays 0, so the
        ' body has no rows and the pager select has no options.
        If objData.Count > 0 Then
            rowCount = objData.Count
            ' Example: 120 rows at 50 per page gives Ceiling(2.4) = 3 pages.
            pageCount = Math.Ceiling(rowCount / recordPerPage)
            ' A page number past the end is clamped to the last page. This happens when a new
            ' search returns fewer rows than the page that was posted. Example: page 5 with 3
            ' pages shows page 3, starting at index 100.
            If ddlDisplay > pageCount Then
                ddlDisplay = pageCount
                curPage = (pageCount - 1) * recordPerPage
            Else
                curPage = (ddlDisplay - 1) * recordPerPage
            End If

            ' On the last page the end index is the final row, so a partial page does not read
            ' past the list. Example: 120 rows on page 3 gives 100 to 119, and page 2 gives 50 to
            ' 99.
            If ddlDisplay = pageCount Then
                endPage = (rowCount - 1)
            Else
                endPage = (curPage + (recordPerPage - 1))
            End If

            For i = curPage To endPage
                ' Row classes alternate, and the first row on every page is row1.
                If bg = 0 Then
                    strList.Append("<tr class=""row1"" >")
                    bg = 1
                Else
                    strList.Append("<tr class=""row0"" >")
                    bg = 0
                End If
                ' The row number is the absolute list position, so the first row of page 2 shows
                ' 51.
                strList.Append("<td style=""text-align:center;"">" & i + 1 & "</td>")
                ' Clicking the code sends the opener to the requesting page with this material's
                ' ID, code, type ID (passed as MaterialVAT) and large-unit ID (passed as
                ' MaterialUnitID), then closes the popup. The script is JavaScript-encoded and
                ' then HTML-attribute-encoded because it sits inside an onclick attribute.
                strList.Append("<td><a href=""#"" onclick=""javascript:" & HttpUtility.HtmlAttributeEncode(OpenerNavigateScript(url_Action & "&DocumentID=" & Request.QueryString("DocumentID") & "&DocumentShopID=" & Request.QueryString("DocumentShopID") & "&MaterialID=" & objData.Item(i).MaterialID & "&MaterialCode=" & objData.Item(i).MaterialCode & "&MaterialVAT=" & objData.Item(i).MaterialTypeID & "&MaterialUnitID=" & objData.Item(i).AddUnitLargeID)) & """>" & HttpUtility.HtmlEncode(objData.Item(i).MaterialCode) & "</a></td>")
                strList.Append("<td>" & HttpUtility.HtmlEncode(objData.Item(i).MaterialName) & "</td>")
                strList.Append("</tr>")
            Next
        End If


        strList.Append("</tbody>")
        strList.Append("<tfoot>")
        strList.Append("<tr>")
        strList.Append("<td colspan=""3"">")
        strList.Append("<div class=""pagination"">")
        ' The select's name must stay ddlDisplay, because Page_Load and this method read the
        ' posted page number by that name.
        strList.Append("<select name=""ddlDisplay"" id=""ddlDisplay"" style=""width:50px;"" onchange=""submit()"">")
        For i = 1 To pageCount
            If i = ddlDisplay Then
                strList.Append("<option value=""" & i & """ selected=""selected"">" & i & "</option>")
            Else
                strList.Append("<option value=""" & i & """>" & i & "</option>")
            End If
        Next
        strList.Append("</select>")
        strList.Append("</div>")
        strList.Append("</td>")
        strList.Append("</tr>")
        strList.Append("</tfoot>")
        strList.Append("</table>")

        responseText.InnerHtml = strList.ToString()

    End Sub

    ''' <summary>
    ''' Fills the group dropdown for a document. Type 12 lists prefinish groups and every other type
    ''' lists normal groups. When the call fails or returns nothing, a single "-- Select --" item
    ''' with value -1 is added, so SelectedValue still converts to an integer for the department
    ''' load.
    ''' </summary>
    Sub LoadMaterialGroup(ByVal docData As Document_Data)
        Dim X As Integer
        Dim ddlItem As System.Web.UI.WebControls.ListItem

        Dim result As String = ""
        Dim msg As String = ""
        Dim materialGroupList As New List(Of ListMaterialGroup_Data)

        ddlMaterialGroup.Items.Clear()

        Select Case documentTypeID
            Case 12 'manufacturing
                If objInv.Material_ListPrefinishMaterialGroup(docData, materialGroupList, result) Then
                    If materialGroupList.Count > 0 Then
                        'dropdown item
                        For X = 0 To materialGroupList.Count - 1
                            ddlItem = New System.Web.UI.WebControls.ListItem
                            ddlItem.Text = materialGroupList(X).MaterialGroupName
                            ddlItem.Value = materialGroupList(X).MaterialGroupID
                            ddlMaterialGroup.Items.Add(ddlItem)
                        Next
                    Else
                        ddlMaterialGroup.Items.Insert(0, "-- Select --")
                        ddlMaterialGroup.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialGroup.Items.Insert(0, "-- Select --")
                    ddlMaterialGroup.Items(0).Value = -1
                End If
            Case Else
                If objInv.Material_ListMaterialGroup(docData, materialGroupList, result) Then
                    If materialGroupList.Count > 0 Then
                        'dropdown item
                        For X = 0 To materialGroupList.Count - 1
                            ddlItem = New System.Web.UI.WebControls.ListItem
                            ddlItem.Text = materialGroupList(X).MaterialGroupName
                            ddlItem.Value = materialGroupList(X).MaterialGroupID
                            ddlMaterialGroup.Items.Add(ddlItem)
                        Next
                    Else
                        ddlMaterialGroup.Items.Insert(0, "-- Select --")
                        ddlMaterialGroup.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialGroup.Items.Insert(0, "-- Select --")
                    ddlMaterialGroup.Items(0).Value = -1
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Template version of the group load. Here types 27, 13 and 12 all use the prefinish group
    ''' list.
    ''' </summary>
    Sub LoadMaterialGroup(ByVal docData As DocumentTemplate_Data)
        Dim X As Integer
        Dim ddlItem As System.Web.UI.WebControls.ListItem

        Dim result As String = ""
        Dim msg As String = ""
        Dim materialGroupList As New List(Of ListMaterialGroup_Data)

        ddlMaterialGroup.Items.Clear()

        Select Case documentTypeID
            Case 27, 13, 12 'manufacturing
                If objInv.Material_ListPrefinishMaterialGroup(docData, materialGroupList, result) Then
                    If materialGroupList.Count > 0 Then
                        'dropdown item
                        For X = 0 To materialGroupList.Count - 1
                            ddlItem = New System.Web.UI.WebControls.ListItem
                            ddlItem.Text = materialGroupList(X).MaterialGroupName
                            ddlItem.Value = materialGroupList(X).MaterialGroupID
                            ddlMaterialGroup.Items.Add(ddlItem)
                        Next
                    Else
                        ddlMaterialGroup.Items.Insert(0, "-- Select --")
                        ddlMaterialGroup.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialGroup.Items.Insert(0, "-- Select --")
                    ddlMaterialGroup.Items(0).Value = -1
                End If
            Case Else
                If objInv.Material_ListMaterialGroup(docData, materialGroupList, result) Then
                    If materialGroupList.Count > 0 Then
                        'dropdown item
                        For X = 0 To materialGroupList.Count - 1
                            ddlItem = New System.Web.UI.WebControls.ListItem
                            ddlItem.Text = materialGroupList(X).MaterialGroupName
                            ddlItem.Value = materialGroupList(X).MaterialGroupID
                            ddlMaterialGroup.Items.Add(ddlItem)
                        Next
                    Else
                        ddlMaterialGroup.Items.Insert(0, "-- Select --")
                        ddlMaterialGroup.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialGroup.Items.Insert(0, "-- Select --")
                    ddlMaterialGroup.Items(0).Value = -1
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the department dropdown for the given group and then searches with the selected
    ''' department, which is the first one or the -1 placeholder. The choice between prefinish and
    ''' normal lists follows the same rule as LoadMaterialGroup.
    ''' </summary>
    Sub LoadMeterialDept(ByVal docData As Document_Data, ByVal materialGroupID As Integer)
        Dim X As Integer
        Dim ddlItem As System.Web.UI.WebControls.ListItem

        Dim result As String = ""
        Dim msg As String = ""
        Dim materialDeptList As New List(Of ListMaterialDept_Data)

        ddlMaterialDept.Items.Clear()

        Select Case documentTypeID
            Case 12 'manufacturing
                If objInv.Material_ListPrefinishMaterialDept(materialGroupID, docData, materialDeptList, result) Then
                    If materialDeptList.Count > 0 Then
                        'dropdown item
                        For X = 0 To materialDeptList.Count - 1
                            ddlItem = New System.Web.UI.WebControls.ListItem
                            ddlItem.Text = materialDeptList(X).MaterialDeptName
                            ddlItem.Value = materialDeptList(X).MaterialDeptID
                            ddlMaterialDept.Items.Add(ddlItem)
                        Next
                    Else
                        ddlMaterialDept.Items.Insert(0, "-- Select --")
                        ddlMaterialDept.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialDept.Items.Insert(0, "-- Select --")
                    ddlMaterialDept.Items(0).Value = -1
                End If
            Case Else
                If objInv.Material_ListMaterialDept(materialGroupID, docData, materialDeptList, result) Then
                    If materialDeptList.Count > 0 Then
                        'dropdown item
                        For X = 0 To materialDeptList.Count - 1
                            ddlItem = New System.Web.UI.WebControls.ListItem
                            ddlItem.Text = materialDeptList(X).MaterialDeptName
                            ddlItem.Value = materialDeptList(X).MaterialDeptID
                            ddlMaterialDept.Items.Add(ddlItem)
                        Next
                    Else
                        ddlMaterialDept.Items.Insert(0, "-- Select --")
                        ddlMaterialDept.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialDept.Items.Insert(0, "-- Select --")
                    ddlMaterialDept.Items(0).Value = -1
                End If
        End Select

        'search material
        SearchMeterialByGroupAndDept(docData, CInt(ddlMaterialDept.SelectedValue))


    End Sub
    ''' <summary>
    ''' Template version of the department load. Types 27, 13 and 12 use prefinish departments. The
    ''' search that follows still uses prefinish materials only for type 12.
    ''' </summary>
    Sub LoadMeterialDept(ByVal docData As DocumentTemplate_Data, ByVal materialGroupID As Integer)
        Dim X As Integer
        Dim ddlItem As System.Web.UI.WebControls.ListItem

        Dim result As String = ""
        Dim msg As String = ""
        Dim materialDeptList As New List(Of ListMaterialDept_Data)

        ddlMaterialDept.Items.Clear()

        Select Case documentTypeID
            Case 27, 13, 12 'manufacturing
                If objInv.Material_ListPrefinishMaterialDept(materialGroupID, docData, materialDeptList, result) Then
                    If materialDeptList.Count > 0 Then
                        'dropdown item
                        For X = 0 To materialDeptList.Count - 1
                            ddlItem = New System.Web.UI.WebControls.ListItem
                            ddlItem.Text = materialDeptList(X).MaterialDeptName
                            ddlItem.Value = materialDeptList(X).MaterialDeptID
                            ddlMaterialDept.Items.Add(ddlItem)
                        Next
                    Else
                        ddlMaterialDept.Items.Insert(0, "-- Select --")
                        ddlMaterialDept.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialDept.Items.Insert(0, "-- Select --")
                    ddlMaterialDept.Items(0).Value = -1
                End If
            Case Else
                If objInv.Material_ListMaterialDept(materialGroupID, docData, materialDeptList, result) Then
                    If materialDeptList.Count > 0 Then
                        'dropdown item
                        For X = 0 To materialDeptList.Count - 1
                            ddlItem = New System.Web.UI.WebControls.ListItem
                            ddlItem.Text = materialDeptList(X).MaterialDeptName
                            ddlItem.Value = materialDeptList(X).MaterialDeptID
                            ddlMaterialDept.Items.Add(ddlItem)
                        Next
                    Else
                        ddlMaterialDept.Items.Insert(0, "-- Select --")
                        ddlMaterialDept.Items(0).Value = -1
                    End If
                Else
                    ddlMaterialDept.Items.Insert(0, "-- Select --")
                    ddlMaterialDept.Items(0).Value = -1
                End If
        End Select

        'search material
        SearchMeterialByGroupAndDept(docData, CInt(ddlMaterialDept.SelectedValue))


    End Sub

    ''' <summary>
    ''' Lists the materials of one department and renders them. Removing SearchCode tells later
    ''' pager postbacks to repeat this group and department search rather than a code search. When
    ''' the module call returns False, ShowReport is not called, so the table is not rebuilt.
    ''' </summary>
    Sub SearchMeterialByGroupAndDept(ByVal docData As Document_Data, ByVal materialDept As Integer)
        Dim msg As String = ""
        Dim objList As New List(Of ListMaterialDetail_Data)
        ViewState.Remove("SearchCode")

        Select Case documentTypeID
            Case 12 'manufacturing
                If objInv.Material_ListPrefinishMaterial(materialDept, docData, objList, msg) Then
                    ShowReport(objList)
                End If
            Case Else
                If objInv.Material_ListMaterial(materialDept, docData, objList, msg) Then
                    ShowReport(objList)
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Template version. Only type 12 uses prefinish materials here.
    ''' </summary>
    Sub SearchMeterialByGroupAndDept(ByVal docData As DocumentTemplate_Data, ByVal materialDept As Integer)
        Dim msg As String = ""
        Dim objList As New List(Of ListMaterialDetail_Data)
        ViewState.Remove("SearchCode")

        Select Case documentTypeID
            Case 12 'manufacturing
                If objInv.Material_ListPrefinishMaterial(materialDept, docData, objList, msg) Then
                    ShowReport(objList)
                End If
            Case Else
                If objInv.Material_ListMaterial(materialDept, docData, objList, msg) Then
                    ShowReport(objList)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Stores the search text in ViewState so pager postbacks can repeat this search. RdoSearch
    ''' value 1 matches by code and 2 by name. Any other value runs no search and leaves the table
    ''' unchanged.
    ''' </summary>
    Sub SearchMaterialByCodeAndName(ByVal docData As Document_Data, ByVal searchCode As String)
        Dim msg As String = ""
        Dim objList As New List(Of ListMaterialDetail_Data)
        ViewState("SearchCode") = searchCode

        Select Case documentTypeID
            Case 12 'manufacturing
                Select Case RdoSearch.SelectedValue
                    Case 1
                        If objInv.Material_SearchPrefinishMaterialByCode(searchCode, docData, objList, msg) Then
                            ShowReport(objList)
                        End If
                    Case 2
                        If objInv.Material_SearchPrefinishMaterialByName(searchCode, docData, objList, msg) Then
                            ShowReport(objList)
                        End If
                End Select
            Case Else
                Select Case RdoSearch.SelectedValue
                    Case 1
                        If objInv.Material_SearchMaterialByCode(searchCode, docData, objList, msg) Then
                            ShowReport(objList)
                        End If
                    Case 2
                        If objInv.Material_SearchMaterialByName(searchCode, docData, objList, msg) Then
                            ShowReport(objList)
                        End If
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Template version, with the same ViewState handling and RdoSearch rule. Type 12 selects
    ''' prefinish materials.
    ''' </summary>
    Sub SearchMaterialByCodeAndName(ByVal docData As DocumentTemplate_Data, ByVal searchCode As String)
        Dim msg As String = ""
        Dim objList As New List(Of ListMaterialDetail_Data)
        ViewState("SearchCode") = searchCode

        Select Case documentTypeID
            Case 12 'manufacturing
                Select Case RdoSearch.SelectedValue
                    Case 1
                        If objInv.Material_SearchPrefinishMaterialByCode(searchCode, docData, objList, msg) Then
                            ShowReport(objList)
                        End If
                    Case 2
                        If objInv.Material_SearchPrefinishMaterialByName(searchCode, docData, objList, msg) Then
                            ShowReport(objList)
                        End If
                End Select
            Case Else
                Select Case RdoSearch.SelectedValue
                    Case 1
                        If objInv.Material_SearchMaterialByCode(searchCode, docData, objList, msg) Then
                            ShowReport(objList)
                        End If
                    Case 2
                        If objInv.Material_SearchMaterialByName(searchCode, docData, objList, msg) Then
                            ShowReport(objList)
                        End If
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Loads document DocID of shop ShopID into the page-level docData, passing docData's own ID
    ''' fields to the module. It returns True on success. The callers ignore the result and continue
    ''' with whatever docData holds.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByRef resultText As String) As Boolean
        If objInv.LoadDocumentDetail(DocID, ShopID, False, docData.DocumentID, docData.DocumentShopID, docData, resultText) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Template version. It fills the docDataTemplate passed by reference, using the template's own
    ''' ID fields, through Template_LoadTemplateDetail.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByRef resultText As String, ByRef docDataTemplate As DocumentTemplate_Data) As Boolean
        If objInv.Template_LoadTemplateDetail(DocID, ShopID, docDataTemplate.TemplateID, docDataTemplate.TemplateShopID, docDataTemplate, resultText) Then
            Return True
        End If
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Closes both connections at the end of every request, including the HQ connection object when
    ''' it was never opened.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
        objCnnHQ.Close()
    End Sub

    ''' <summary>
    ''' Fields do not survive between requests, so the document is reloaded before the department
    ''' list is rebuilt for the new group. LoadMeterialDept already searches with the first
    ''' department, and the explicit search after it renders the same table again.
    ''' </summary>
    Protected Sub ddlMaterialGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlMaterialGroup.SelectedIndexChanged
        Dim resultTxt As String = ""

        If checkConHQ = False Then
            Exit Sub
        End If

        If Request.QueryString("from") Is Nothing Then

            ' The IDs come straight from the query string here and are converted implicitly to
            ' Integer, unlike the IsNumeric-checked values Page_Load uses.
            LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), resultTxt)
            LoadMeterialDept(docData, ddlMaterialGroup.SelectedValue)
            SearchMeterialByGroupAndDept(docData, CInt(ddlMaterialDept.SelectedValue))
        Else

            LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), resultTxt, docDataTemplate)
            LoadMeterialDept(docDataTemplate, ddlMaterialGroup.SelectedValue)
            SearchMeterialByGroupAndDept(docDataTemplate, CInt(ddlMaterialDept.SelectedValue))
        End If

    End Sub

    ''' <summary>
    ''' Reloads the document and lists the materials of the newly selected department. This also
    ''' clears any stored code search.
    ''' </summary>
    Protected Sub ddlMaterialDept_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlMaterialDept.SelectedIndexChanged
        Dim resultTxt As String = ""

        If checkConHQ = False Then
            Exit Sub
        End If

        If Request.QueryString("from") Is Nothing Then
            LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), resultTxt)
            SearchMeterialByGroupAndDept(docData, CInt(ddlMaterialDept.SelectedValue))
        Else
            LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), resultTxt, docDataTemplate)
            SearchMeterialByGroupAndDept(docDataTemplate, CInt(ddlMaterialDept.SelectedValue))
        End If

    End Sub

    ''' <summary>
    ''' A text change in the code box runs the same code or name search as the Search button, using
    ''' the current RdoSearch choice.
    ''' </summary>
    Protected Sub txtMaterialCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaterialCode.TextChanged
        Dim resultTxt As String = ""
        If checkConHQ = False Then
            Exit Sub
        End If

        If Request.QueryString("from") Is Nothing Then
            LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), resultTxt)
            SearchMaterialByCodeAndName(docData, txtMaterialCode.Text)
        Else
            LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), resultTxt, docDataTemplate)
            SearchMaterialByCodeAndName(docDataTemplate, txtMaterialCode.Text)
        End If

    End Sub

    ''' <summary>
    ''' Opens the multi-add page for the selected department. It passes the requesting page name,
    ''' the document IDs parsed in Page_Load and the shared pms_url context.
    ''' </summary>
    Protected Sub btnAddMultiMaterials_ServerClick(sender As Object, e As EventArgs) Handles btnAddMultiMaterials.ServerClick

        If checkConHQ = False Then
            Exit Sub
        End If

        Response.Redirect("AddMultiMaterials.aspx?requestFormID=" & Request.QueryString("requestFormID") & "&MaterialDept=" & ddlMaterialDept.SelectedValue & "&DocumentID=" & documentID & "&DocumentShopID=" & documentShopID & pms_url)
    End Sub

    ''' <summary>
    ''' Reloads the document or template and runs a code or name search with the typed text. The
    ''' text is kept in ViewState for paging.
    ''' </summary>
    Protected Sub btnSearch_ServerClick(sender As Object, e As EventArgs) Handles btnSearch.ServerClick
        Dim resultTxt As String = ""
        If checkConHQ = False Then
            Exit Sub
        End If

        If Request.QueryString("from") Is Nothing Then
            LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), resultTxt)
            SearchMaterialByCodeAndName(docData, txtMaterialCode.Text)
        Else
            LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), resultTxt, docDataTemplate)
            SearchMaterialByCodeAndName(docDataTemplate, txtMaterialCode.Text)
        End If

    End Sub
End Class
