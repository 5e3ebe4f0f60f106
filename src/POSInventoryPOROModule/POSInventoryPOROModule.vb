Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient

Namespace POSInventoryPOROModule

    ''' <summary>
    ''' Header keys of a document; LoadDocumentDetail hands the loaded values back through its ByRef
    ''' arguments, not through this object.
    ''' </summary>
    Public Class Document_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
    End Class

    Public Class DocumentTemplate_Data
        Public TemplateID As Integer
        Public TemplateShopID As Integer
    End Class

    Public Class ListMaterialGroup_Data
        Public MaterialGroupID As Integer
        Public MaterialGroupName As String
    End Class

    Public Class ListMaterialDept_Data
        Public MaterialDeptID As Integer
        Public MaterialDeptName As String
    End Class

    ''' <summary>
    ''' Holds the five columns that MaterialColumns selects, mapped by name in ReadMaterials.
    ''' </summary>
    Public Class ListMaterialDetail_Data
        Public MaterialID As Integer
        Public MaterialCode As String
        Public MaterialName As String
        Public MaterialTypeID As Integer
        Public AddUnitLargeID As Integer
    End Class

    ''' <summary>
    ''' Documents, templates and the materials that they pick, read from one inventory's database.
    ''' Pre-finished materials (IsPrefinish) are the ones that manufacturing documents work with.
    ''' Each Material_ function fills its list and returns True, or returns False with the reason in result;
    ''' its docData is the document's or the template's data, on which the lists don't depend.
    ''' </summary>
    Public Class POSInventoryPOROModule

        ''' <summary>
        ''' Every material query starts from this text; ReadMaterials appends a WHERE condition and
        ''' then ORDER BY MaterialCode, so the constant must end with "WHERE " and its trailing
        ''' space.
        ''' </summary>
        Private Const MaterialColumns As String = "SELECT MaterialID, MaterialCode, MaterialName, MaterialTypeID, AddUnitLargeID FROM materials WHERE "
        ''' <summary>
        ''' A subquery giving the departments that hold at least one pre-finished material; it is
        ''' placed inside the IN (...) lists below, so a group or department is listed only when
        ''' some material in it has IsPrefinish = 1.
        ''' </summary>
        Private Const PrefinishDepts As String = "SELECT MaterialDeptID FROM materials WHERE IsPrefinish = 1"

        Private objDB As CDBUtil
        ''' <summary>
        ''' The class neither opens nor disposes this connection; the caller that passed it in owns
        ''' its lifetime.
        ''' </summary>
        Private objCnn As MySqlConnection

        ''' <summary>
        ''' Only objDB and objCnn are kept; staffID, inventoryID and langID don't change any query.
        ''' </summary>
        Public Sub New(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal inventoryID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
        End Sub

        ''' <summary>Loads a document's header; the page asks for no detail lines (withDetail False).</summary>
        Public Function LoadDocumentDetail(ByVal documentID As Integer, ByVal shopID As Integer, ByVal withDetail As Boolean, ByRef loadedDocumentID As Integer, ByRef loadedShopID As Integer, ByVal docData As Document_Data, ByRef result As String) As Boolean
            ' Both keys must match: a document ID that exists only under another shop gives False,
            ' with LoadHeader's "No row" message in result.
            Return LoadHeader("SELECT DocumentID, ShopID FROM document WHERE DocumentID = @p0 AND ShopID = @p1", documentID, shopID, loadedDocumentID, loadedShopID, result)
        End Function

        Public Function Template_LoadTemplateDetail(ByVal templateID As Integer, ByVal shopID As Integer, ByRef loadedTemplateID As Integer, ByRef loadedShopID As Integer, ByVal docData As DocumentTemplate_Data, ByRef result As String) As Boolean
            ' The same lookup against document_template; on success the ByRef arguments echo the
            ' row's TemplateID and ShopID, and docData is left as it was passed.
            Return LoadHeader("SELECT TemplateID, ShopID FROM document_template WHERE TemplateID = @p0 AND ShopID = @p1", templateID, shopID, loadedTemplateID, loadedShopID, result)
        End Function

        Public Function Material_ListMaterialGroup(ByVal docData As Object, ByVal groupList As List(Of ListMaterialGroup_Data), ByRef result As String) As Boolean
            ' Every group is listed, whether or not it has departments or materials.
            Return ReadGroups("SELECT MaterialGroupID, MaterialGroupName FROM materialgroup ORDER BY MaterialGroupID", groupList, result)
        End Function

        Public Function Material_ListPrefinishMaterialGroup(ByVal docData As Object, ByVal groupList As List(Of ListMaterialGroup_Data), ByRef result As String) As Boolean
            ' Nested IN: pre-finished materials give their departments, and those departments give
            ' their groups. Because IN only tests membership, each group appears once even when
            ' several departments qualify.
            Return ReadGroups("SELECT MaterialGroupID, MaterialGroupName FROM materialgroup WHERE MaterialGroupID IN (SELECT MaterialGroupID FROM materialdept WHERE MaterialDeptID IN (" & PrefinishDepts & ")) ORDER BY MaterialGroupID", groupList, result)
        End Function

        Public Function Material_ListMaterialDept(ByVal materialGroupID As Integer, ByVal docData As Object, ByVal deptList As List(Of ListMaterialDept_Data), ByRef result As String) As Boolean
            ' materialGroupID becomes @p0; a group with no departments adds nothing to deptList
            ' and still returns True.
            Return ReadDepts("SELECT MaterialDeptID, MaterialDeptName FROM materialdept WHERE MaterialGroupID = @p0 ORDER BY MaterialDeptID", materialGroupID, deptList, result)
        End Function

        Public Function Material_ListPrefinishMaterialDept(ByVal materialGroupID As Integer, ByVal docData As Object, ByVal deptList As List(Of ListMaterialDept_Data), ByRef result As String) As Boolean
            ' Keeps the group filter and adds the pre-finished department set, so a department
            ' with no pre-finished material is hidden even inside its own group.
            Return ReadDepts("SELECT MaterialDeptID, MaterialDeptName FROM materialdept WHERE MaterialGroupID = @p0 AND MaterialDeptID IN (" & PrefinishDepts & ") ORDER BY MaterialDeptID", materialGroupID, deptList, result)
        End Function

        Public Function Material_ListMaterial(ByVal materialDeptID As Integer, ByVal docData As Object, ByVal materialList As List(Of ListMaterialDetail_Data), ByRef result As String) As Boolean
            ' Every material of the department, whether it is pre-finished or not.
            Return ReadMaterials("MaterialDeptID = @p0", materialDeptID, materialList, result)
        End Function

        Public Function Material_ListPrefinishMaterial(ByVal materialDeptID As Integer, ByVal docData As Object, ByVal materialList As List(Of ListMaterialDetail_Data), ByRef result As String) As Boolean
            Return ReadMaterials("IsPrefinish = 1 AND MaterialDeptID = @p0", materialDeptID, materialList, result)
        End Function

        Public Function Material_SearchMaterialByCode(ByVal materialCode As String, ByVal docData As Object, ByVal materialList As List(Of ListMaterialDetail_Data), ByRef result As String) As Boolean
            ' CONCAT wraps the value in %, so "S00" finds S001, S002 and S003, and an empty string
            ' matches every material. The value travels as a parameter, so any % or _ inside it
            ' still acts as a LIKE wildcard.
            Return ReadMaterials("MaterialCode LIKE CONCAT('%', @p0, '%')", materialCode, materialList, result)
        End Function

        Public Function Material_SearchMaterialByName(ByVal materialName As String, ByVal docData As Object, ByVal materialList As List(Of ListMaterialDetail_Data), ByRef result As String) As Boolean
            ' Applies the same substring rule as the code search, here to MaterialName.
            Return ReadMaterials("MaterialName LIKE CONCAT('%', @p0, '%')", materialName, materialList, result)
        End Function

        Public Function Material_SearchPrefinishMaterialByCode(ByVal materialCode As String, ByVal docData As Object, ByVal materialList As List(Of ListMaterialDetail_Data), ByRef result As String) As Boolean
            ' IsPrefinish is ANDed with the LIKE, so a code match never brings in a material that
            ' isn't pre-finished.
            Return ReadMaterials("IsPrefinish = 1 AND MaterialCode LIKE CONCAT('%', @p0, '%')", materialCode, materialList, result)
        End Function

        Public Function Material_SearchPrefinishMaterialByName(ByVal materialName As String, ByVal docData As Object, ByVal materialList As List(Of ListMaterialDetail_Data), ByRef result As String) As Boolean
            Return ReadMaterials("IsPrefinish = 1 AND MaterialName LIKE CONCAT('%', @p0, '%')", materialName, materialList, result)
        End Function

        Private Function LoadHeader(ByVal sql As String, ByVal id As Integer, ByVal shopID As Integer, ByRef loadedID As Integer, ByRef loadedShopID As Integer, ByRef result As String) As Boolean
            Dim rows As New List(Of DataRow)
            ' Function(row) row keeps each DataRow as it is; a failed query returns False here
            ' with Fill's message already in result.
            If Not objDB.Fill(sql, objCnn, rows, Function(row) row, result, id, shopID) Then Return False
            ' Unlike the list readers, an empty result counts as a failure; for example, ID 7 in
            ' shop 1 gives "No row 7 of shop 1".
            If rows.Count = 0 Then
                result = "No row " & id & " of shop " & shopID
                Return False
            End If
            ' Only the first row is used: ordinal 0 is the ID and ordinal 1 is the shop.
            loadedID = rows(0)(0)
            loadedShopID = rows(0)(1)
            Return True
        End Function

        Private Function ReadGroups(ByVal sql As String, ByVal groupList As List(Of ListMaterialGroup_Data), ByRef result As String) As Boolean
            ' All three readers append to the list they are given; a caller that reuses a list has
            ' to clear it first.
            Return objDB.Fill(sql, objCnn, groupList, Function(row) New ListMaterialGroup_Data With {.MaterialGroupID = row("MaterialGroupID"), .MaterialGroupName = row("MaterialGroupName")}, result)
        End Function

        Private Function ReadDepts(ByVal sql As String, ByVal materialGroupID As Integer, ByVal deptList As List(Of ListMaterialDept_Data), ByRef result As String) As Boolean
            Return objDB.Fill(sql, objCnn, deptList, Function(row) New ListMaterialDept_Data With {.MaterialDeptID = row("MaterialDeptID"), .MaterialDeptName = row("MaterialDeptName")}, result, materialGroupID)
        End Function

        Private Function ReadMaterials(ByVal condition As String, ByVal value As Object, ByVal materialList As List(Of ListMaterialDetail_Data), ByRef result As String) As Boolean
            ' value is an Object so that one reader serves both the Integer department ID and the
            ' String search text as @p0; ORDER BY MaterialCode sorts both department listings and
            ' search results by code.
            Return objDB.Fill(MaterialColumns & condition & " ORDER BY MaterialCode", objCnn, materialList, Function(row) New ListMaterialDetail_Data With {.MaterialID = row("MaterialID"), .MaterialCode = row("MaterialCode"), .MaterialName = row("MaterialName"), .MaterialTypeID = row("MaterialTypeID"), .AddUnitLargeID = row("AddUnitLargeID")}, result, value)
        End Function

    End Class

End Namespace
