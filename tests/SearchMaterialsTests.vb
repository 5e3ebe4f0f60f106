''' <summary>The search window's jobs, run against the page that ./start serves.</summary>
Public Class DocumentTests
    ''' <summary>
    ''' A receive document on inventory 1 in language 2; most tests start from this query string,
    ''' and the manufacturing test swaps its DocumentTypeID.
    ''' </summary>
    Public Const Receive As String = "requestFormID=ReceiveDocument&InvenID=1&DocumentTypeID=1&DocumentID=1&DocumentShopID=1&LangID=2&StaffID=2&StaffRoleID=2&RequestDocumentTypeID=5&TranferDocumentTypeID=4"

    Private Shared Function Range(ByVal first As Integer, ByVal last As Integer) As String()
        ' Expected codes, for example Range(51, 60) gives the ten codes M051 to M060 through the
        ' "000" format.
        Return Enumerable.Range(first, last - first + 1).Select(Function(n) "M" & n.ToString("000")).ToArray()
    End Function

    <Fact>
    Public Sub OpensWithTextsListsAndMaterialLinks()
        Dim page As New Browser(Receive)
        Assert.Contains(">Add multi materials</button>", page.Html)
        Assert.Contains("<span id=""lb4"">Material group</span>", page.Html)
        Assert.Contains("<label for=""RdoSearch_1"">Name</label>", page.Html)
        Assert.Contains(">Material code</th>", page.Html)
        Assert.Equal({"Food", "Beverage", "Packaging"}, page.Options("ddlMaterialGroup"))
        Assert.Equal({"Meat", "Sauce"}, page.Options("ddlMaterialDept"))
        ' The first page holds 50 codes, M001 to M050.
        Assert.Equal(Range(1, 50), page.Codes())
        ' The HTML is decoded first so that entities in the markup compare equal to the plain
        ' script text.
        Assert.Contains("location.href='./ReceiveDocument.aspx?selMaterial=1&ModeEdit=1&Action=2&LangID=2&StaffID=2&StaffRoleID=2&headHQOrBranch=0&DocumentTypeID=1&RequestDocumentTypeID=5&TranferDocumentTypeID=4&InvenID=1&DocumentID=1&DocumentShopID=1&MaterialID=2&MaterialCode=M002&MaterialVAT=1&MaterialUnitID=12';window.close();", WebUtility.HtmlDecode(page.Html))
    End Sub

    <Fact>
    Public Sub ChoosingAGroupListsItsDepartmentsAndMaterials()
        Dim page As New Browser(Receive)
        ' __EVENTTARGET names the control that raised the postback, as ASP.NET's auto-postback
        ' script sets it.
        page.Post("__EVENTTARGET", "ddlMaterialGroup", "ddlMaterialGroup", "2")
        Assert.Equal({"Coffee", "Syrup"}, page.Options("ddlMaterialDept"))
        Assert.Equal({"C001"}, page.Codes())
        page.Post("__EVENTTARGET", "ddlMaterialGroup", "ddlMaterialGroup", "3")
        ' Group 3 has no departments, so only the placeholder remains and no materials are listed.
        Assert.Equal({"-- Select --"}, page.Options("ddlMaterialDept"))
        Assert.Empty(page.Codes())
    End Sub

    <Fact>
    Public Sub ChoosingADepartmentListsItsMaterials()
        Dim page As New Browser(Receive)
        page.Post("__EVENTTARGET", "ddlMaterialDept", "ddlMaterialDept", "2")
        Assert.Equal({"S001", "S002", "S003"}, page.Codes())
    End Sub

    <Fact>
    Public Sub PagesShowFiftyMaterialsAndPastTheLastShowTheLast()
        Dim page As New Browser(Receive)
        ' With no __EVENTTARGET, the post only carries ddlDisplay = 2, the second page, whose
        ' first row is numbered 51.
        page.Post("ddlDisplay", "2")
        Assert.Equal(Range(51, 60), page.Codes())
        Assert.Contains("<td style=""text-align:center;"">51</td>", page.Html)
        ' Page 99 is past the end, so the last page, M051 to M060, is shown again.
        page.Post("ddlDisplay", "99")
        Assert.Equal(Range(51, 60), page.Codes())
        page.Post("__EVENTTARGET", "ddlMaterialDept", "ddlMaterialDept", "2")
        ' The code search isn't limited to the chosen department, as Material_SearchMaterialByCode
        ' shows, so "M" reaches every M code and paging applies to the results.
        page.Post("__EVENTTARGET", "btnSearch", "RdoSearch", "1", "txtMaterialCode", "M")
        page.Post("ddlDisplay", "2")
        Assert.Equal(Range(51, 60), page.Codes())
    End Sub

    <Fact>
    Public Sub SearchesByPartOfCodeOrName()
        Dim page As New Browser(Receive)
        ' RdoSearch 1 searches codes, and "S00" matches any code that contains it.
        page.Post("__EVENTTARGET", "btnSearch", "RdoSearch", "1", "txtMaterialCode", "S00")
        Assert.Equal({"S001", "S002", "S003"}, page.Codes())
        ' RdoSearch 2 searches names; here the postback comes from the text box rather than the
        ' button and still runs the search.
        page.Post("__EVENTTARGET", "txtMaterialCode", "RdoSearch", "2", "txtMaterialCode", "curry")
        Assert.Equal({"S002", "S003"}, page.Codes())
    End Sub

    <Fact>
    Public Sub ManufacturingListsPrefinishedMaterialsOnly()
        ' Document type 12 is expected to list only pre-finished groups, departments and
        ' materials.
        Dim page As New Browser(Receive.Replace("DocumentTypeID=1&", "DocumentTypeID=12&"))
        Assert.Equal({"Food", "Beverage"}, page.Options("ddlMaterialGroup"))
        Assert.Equal({"Sauce"}, page.Options("ddlMaterialDept"))
        Assert.Equal({"S002", "S003"}, page.Codes())
        ' RdoSearch isn't sent as a change, so the option already checked on the page is used, and
        ' the results still keep to pre-finished materials.
        page.Post("__EVENTTARGET", "btnSearch", "txtMaterialCode", "S00")
        Assert.Equal({"S002", "S003"}, page.Codes())
    End Sub

    <Fact>
    Public Sub TemplateListsThroughTheTemplateWithoutAddMulti()
        ' Opened from a template rather than a document, the page must not offer the add-multi
        ' button.
        Dim page As New Browser("requestFormID=DocumentTemplate&from=template&DocumentID=1&DocumentShopID=1&DocumentTypeID=13&InvenID=1")
        Assert.DoesNotContain("btnAddMultiMaterials", page.Html)
        Assert.Equal({"Food", "Beverage"}, page.Options("ddlMaterialGroup"))
        Assert.Equal({"S001", "S002", "S003"}, page.Codes())
        page.Post("__EVENTTARGET", "ddlMaterialGroup", "ddlMaterialGroup", "2")
        Assert.Equal({"Y001"}, page.Codes())
    End Sub

    <Fact>
    Public Sub AddMultiMaterialsRedirectsWithTheChosenDepartment()
        Dim page As New Browser(Receive)
        page.Post("__EVENTTARGET", "ddlMaterialDept", "ddlMaterialDept", "2")
        ' The button's postback answers with a redirect, which Browser doesn't follow, so Location
        ' holds its target.
        page.Post("__EVENTTARGET", "btnAddMultiMaterials")
        ' MaterialDept=2 carries the department chosen in the previous post.
        Assert.EndsWith("/AddMultiMaterials.aspx?requestFormID=ReceiveDocument&MaterialDept=2&DocumentID=1&DocumentShopID=1&LangID=2&StaffID=2&StaffRoleID=2&headHQOrBranch=0&DocumentTypeID=1&RequestDocumentTypeID=5&TranferDocumentTypeID=4&InvenID=1", page.Location)
    End Sub
End Class

''' <summary>A branch's request reads HQ's database, which the shop's IP-connection row names.</summary>
Public Class BranchRequestTests
    ''' <summary>
    ''' Inventory 2 with document type 17 is the branch request whose lists come from HQ's database.
    ''' </summary>
    Private Const Request As String = "requestFormID=RequestDocument&InvenID=2&DocumentTypeID=17&DocumentID=1&DocumentShopID=1"

    <Fact>
    Public Sub ListsHQsMaterials()
        Dim page As New Browser(Request)
        Assert.Equal({"HQ stock", "HQ packaging"}, page.Options("ddlMaterialGroup"))
        Assert.Equal({"HQ001", "HQ002"}, page.Codes())
    End Sub

    <Fact>
    Public Sub UnreachableHQSendsTheOpenerBack()
        ' Opened while HQ can still be reached, so that a later postback from this page can be
        ' checked as well.
        Dim opened As New Browser(Request)
        ' Renames the database in shop 1's IP-connection row so that the next connection to HQ
        ' fails.
        NameHQDatabase("pos_missing")
        Try
            Dim page As New Browser(Request)
            Assert.DoesNotContain("ddlMaterialGroup", page.Html)
            Assert.Contains("<span id=""msgResponse"">HQ's database can't be reached. Please try again later.</span>", page.Html)
            ' The page sends its opener back to the request document and closes itself.
            Assert.Contains("window.parent.opener.document.location.href='./RequestDocument.aspx?Action=2&LangID=2&StaffID=2&StaffRoleID=2&headHQOrBranch=1&DocumentTypeID=17&RequestDocumentTypeID=0&TranferDocumentTypeID=3&InvenID=2&DocumentID=1&DocumentShopID=1';window.close();", page.Html)
            ' A postback from the page opened earlier must also notice that the database is
            ' missing.
            opened.Post("__EVENTTARGET", "ddlMaterialGroup", "ddlMaterialGroup", "2")
            Assert.Contains("window.parent.opener.document.location.href='./RequestDocument.aspx?Action=2&", opened.Html)
        Finally
            ' Restores the name even when an assertion fails, so the other tests can still reach
            ' HQ.
            NameHQDatabase("pos_hq")
        End Try
    End Sub

    Private Shared Sub NameHQDatabase(ByVal name As String)
        ' Writes straight to the shop database, outside the page, so the page sees the change on
        ' its next request.
        Using cnn As New MySql.Data.MySqlClient.MySqlConnection("Server=127.0.0.1;Database=pos_shop;Uid=pos;Pwd=pos")
            cnn.Open()
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("UPDATE shop_ipconnection SET DatabaseName = @name WHERE ShopID = 1", cnn)
                cmd.Parameters.AddWithValue("@name", name)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
