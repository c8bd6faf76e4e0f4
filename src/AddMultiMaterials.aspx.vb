Imports MySql.Data.MySqlClient
Imports System.Data
Imports System.Math
Imports POSMySQL.POSControl
Imports POSInventoryPOROModule
Imports pRoMiSeLanguage
Imports System.Globalization

Partial Class Inventory_AddMultiMaterials
    Inherits System.Web.UI.Page

#Region "Declare Variable"

    ''' <summary>
    ''' Local database helper and its connection. Page_Load opens the connection on every request
    ''' and Page_Unload closes it. It is used on both the branch and HQ paths for shop lookups,
    ''' format settings, the stock query and the document-type lookup.
    ''' </summary>
    Private objDB As New CDBUtil
    Private objCnn As New MySqlConnection

    Private xUtilsFunc As New UtilityFunction
    Private formatObject As New FormatClass
    ''' <summary>
    ''' Document being edited. Each request starts with a fresh Document_Data in Page_Load, so every
    ''' handler calls LoadNewDocument before reading it.
    ''' </summary>
    Private docData As Document_Data
    ''' <summary>
    ''' Companion order-amount document, used only for prefinish documents (type 12).
    ''' LoadNewDocument resets it on every call, so a value from an earlier load never carries over.
    ''' </summary>
    Private docOrderAmountData As Document_Data

    ''' <summary>
    ''' Inventory module that every material listing and update goes through. Page_Load binds it to
    ''' either the HQ connection or the local one. It stays Nothing when the HQ connection cannot be
    ''' set up, which is why handlers check checkConHQ before using it.
    ''' </summary>
    Private objInv As POSInventoryPOROModule.POSInventoryPOROModule

    ''' <summary>
    ''' Amounts are always formatted with en-US, so the text shown and stored in hidden fields does
    ''' not depend on the server's culture.
    ''' </summary>
    Private InvC As CultureInfo

    Private ListLangData As New List(Of Language_Data)
    ''' <summary>
    ''' These defaults apply only when the matching query-string value is absent.
    ''' </summary>
    Private InvId As Integer = 1
    Private langID As Integer = 2
    Private staffID As Integer = 2
    Private staffRoleID As Integer = 2

    Private documentID As Integer = 0
    Private documentShopID As Integer = 0
    Private requestFormID As String = 0
    Private documentTypeID As Integer = 0
    Private RequestDocumentTypeID As Integer = 0
    ''' <summary>
    ''' Defaults to 3 unless the query string supplies a numeric TranferDocumentTypeID.
    ''' </summary>
    Private TranferDocumentTypeID As Integer = 3
    ''' <summary>
    ''' 0 selects the local connection and 1 selects the HQ connection. Page_Load sets it from
    ''' InvenID.
    ''' </summary>
    Private headHQOrBranch As Integer = 0
    ''' <summary>
    ''' Query-string tail that Page_Load rebuilds on every request. It is appended to each URL that
    ''' sends the opener window back to the requesting form, so that form keeps its language, staff
    ''' and document-type context.
    ''' </summary>
    Private pms_url As String = ""

    Private objDBHQ As New CDBUtil
    Private objCnnHQ As New MySqlConnection
    Private IPServer As String = ""
    Private DBName As String = ""
    ''' <summary>
    ''' Starts True and is set False only when the HQ path cannot connect. Page_Load and the
    ''' dropdown handlers stop early when it is False.
    ''' </summary>
    Private checkConHQ As Boolean = True

#End Region


#Region "' ----------- For Multi Language Support -----------"

    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""
    ''' <summary>
    ''' Message shown when HQ is unreachable. SetLanguage fills it, so SetLanguage must run before
    ''' the HQ connection attempt.
    ''' </summary>
    Dim msgCheckHQ As String = ""
    ''' <summary>
    ''' Numeric format for every amount and stock figure on the page. The same formatted text goes
    ''' into both the visible boxes and the hidden baselines that SaveMultiMaterial compares
    ''' against.
    ''' </summary>
    Dim materialFormat As String = ""

    ''' <summary>
    ''' Values placed into URLs as the Action parameter. Links back to the opener always use
    ''' LoadNewDocument (2).
    ''' </summary>
    Public Enum ActionForm
        LoadOldDocument = 1
        LoadNewDocument = 2
    End Enum

#End Region


    ''' <summary>
    ''' Order matters here: open the local connection, read the query string, load language text,
    ''' choose and open the inventory connection, then either do the first render, apply a
    ''' single-row update (Action=1), or re-render for a page change.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        objCnn = objDB.EstablishConnection()

        If Request.QueryString("LangID") IsNot Nothing Then
            langID = CInt(Request.QueryString("LangID"))
        End If

        If Request.QueryString("StaffID") IsNot Nothing Then
            staffID = CInt(Request.QueryString("StaffID"))
        End If

        If Request.QueryString("StaffRoleID") IsNot Nothing Then
            staffRoleID = CInt(Request.QueryString("StaffRoleID"))
        End If

        If IsNumeric(Request.QueryString("InventoryID")) Then
            InvId = CInt(Request.QueryString("InventoryID"))
        End If
        Dim resultText As String = ""
        Dim ShopDefaultList As New List(Of ClsWebInventory.Shop_Data)
        ' Looks up the default inventory shops for the staff role through the local connection.
        ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, ShopDefaultList, resultText)

        ' For example, InvenID=1 gives headHQOrBranch 0 (local connection), and any other value
        ' gives 1 (HQ connection).
        If Request.QueryString("InvenID") = 1 Then headHQOrBranch = 0 Else headHQOrBranch = 1


        ' This assignment overrides the InventoryID value read above. It is the InvId that the
        ' inventory module is constructed with.
        InvId = Request.QueryString("InvenID")
        requestFormID = Request.QueryString("requestFormID")


        If IsNumeric(Request.QueryString("documentTypeID")) Then
            documentTypeID = CInt(Request.QueryString("documentTypeID"))
        End If

        If IsNumeric(Request.QueryString("RequestDocumentTypeID")) Then
            RequestDocumentTypeID = CInt(Request.QueryString("RequestDocumentTypeID"))
        End If

        If IsNumeric(Request.QueryString("TranferDocumentTypeID")) Then
            TranferDocumentTypeID = CInt(Request.QueryString("TranferDocumentTypeID"))
        End If

        If IsNumeric(Request.QueryString("DocumentShopID")) Then
            documentShopID = CInt(Request.QueryString("DocumentShopID"))
        End If

        If IsNumeric(Request.QueryString("DocumentID")) Then
            documentID = CInt(Request.QueryString("DocumentID"))
        End If

        requestFormID = Request.QueryString("requestFormID")

        ' For example, with requestFormID AddReduceStock_New and LangID 2, the tail starts
        ' "&requestFormID=AddReduceStock_New&LangID=2". The document IDs are added separately
        ' where a URL is built.
        pms_url = "&requestFormID=" & requestFormID & "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&headHQOrBranch=" & headHQOrBranch & _
                  "&documentTypeID=" & documentTypeID & "&RequestDocumentTypeID=" & RequestDocumentTypeID & "&TranferDocumentTypeID=" & TranferDocumentTypeID & "&InvenID=" & Request.QueryString("InvenID")

        docData = New Document_Data

        Dim pageAction As String = ""
        ' For example, "AddReduceStock_New.aspx?Action=2&requestFormID=...". The close button and
        ' the HQ-failure script append DocumentID and DocumentShopID to this.
        pageAction = requestFormID & ".aspx?Action=" & ActionForm.LoadNewDocument & pms_url

        ' JavaScriptStringEncode keeps the URL inside the single-quoted script literal. The script
        ' reloads the opener window and then closes this popup.
        btnClosewindow.Attributes("onclick") = "javascript:window.parent.opener.document.location.href='" & System.Web.HttpUtility.JavaScriptStringEncode(pageAction & "&DocumentID=" & Request.QueryString("DocumentID") & "&DocumentShopID=" & Request.QueryString("DocumentShopID")) & "';window.close();"

        ' AddReduceStock_New shows four decimals (for example 1.2500). Every other form shows two
        ' (1.25).
        If requestFormID = "AddReduceStock_New" Then
            materialFormat = "###0.0000"
        Else
            materialFormat = "###0.00"
        End If


        ' Must run before the HQ check so that msgCheckHQ already holds its text when a failure is
        ' reported.
        SetLanguage()

        xUtilsFunc.FormatParam(formatObject, langID, objCnn)
        InvC = New CultureInfo("en-US")


        Dim AddItemAction As String = ""

        ' HQ path: take the database name and server from the stored IP connection when online
        ' mode is 1, otherwise from the DBName and DBServer app settings.
        If headHQOrBranch = 1 Then

            Dim pRequestOnlineMode As Integer = 0
            Dim ipConn As List(Of ClsWebInventory.IPConnection_Data) = ClsWebInventory.Shops.GetIPConnection(objDB, objCnn, 1, resultText)
            pRequestOnlineMode = ClsWebInventory.Documents.CheckRequestOnlineMode(objDB, objCnn, 17)

            If pRequestOnlineMode = 1 Then
                ' Uses the first returned connection row.
                DBName = ipConn(0).DatabaseName
                IPServer = ipConn(0).IPConnection

            Else

                DBName = System.Configuration.ConfigurationSettings.AppSettings("DBName")
                IPServer = System.Configuration.ConfigurationSettings.AppSettings("DBServer")

            End If

            ' Both the database name and the server must be non-empty before a connection is
            ' attempted.
            If DBName <> "" And IPServer <> "" Then

                Try

                    ' The host is pinged first, so an unreachable server is reported without
                    ' waiting on a connection attempt. On failure the form is hidden, the message
                    ' is shown, and a startup script reloads the opener and closes the popup.
                    If (ClsWebInventory.Shops.PingHost(IPServer)) Then
                        objCnnHQ = objDBHQ.EstablishConnection(IPServer, DBName)
                        objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDBHQ, objCnnHQ, staffID, InvId, langID)
                        checkConHQ = True

                    Else

                        condition.Visible = False
                        checkConHQ = False
                        msgResponse.Text = msgCheckHQ
                        AddItemAction = "window.parent.opener.document.location.href='" & System.Web.HttpUtility.JavaScriptStringEncode(pageAction & "&DocumentID=" & Request.QueryString("DocumentID") & "&DocumentShopID=" & Request.QueryString("DocumentShopID")) & "';window.close();"
                        Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", AddItemAction, True)

                    End If


                Catch ex As Exception

                    ' Any exception while connecting is handled the same way as an unreachable
                    ' host.
                    condition.Visible = False
                    checkConHQ = False
                    msgResponse.Text = msgCheckHQ
                    Dim AddItem As String = ""
                    AddItem = "window.parent.opener.document.location.href='" & System.Web.HttpUtility.JavaScriptStringEncode(pageAction & "&DocumentID=" & Request.QueryString("DocumentID") & "&DocumentShopID=" & Request.QueryString("DocumentShopID")) & "';window.close();"
                    Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", AddItem, True)

                End Try

            Else

                ' When settings are missing, the form is hidden and the message is shown, but no
                ' script closes the window.
                condition.Visible = False
                checkConHQ = False
                msgResponse.Text = msgCheckHQ

            End If
        Else

            ' Branch path: the module works over the local connection already opened above.
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

        End If

        ' The inventory module was not created, so nothing below can run.
        If checkConHQ = False Then
            Exit Sub
        End If

        Dim stringFilter As String = ""

        ' First GET only. The document is loaded, then either one row is updated from request
        ' parameters (Action=1) or the dropdowns are filled and page 1 is rendered.
        If Not Page.IsPostBack Then
            LoadNewDocument(documentShopID, documentID, documentTypeID, resultText)

            If Request.QueryString("Action") IsNot Nothing Then

                If Request.QueryString("Action") = 1 Then

                    Dim id As String = ""
                    Dim qtyValue As String = ""
                    Dim pos As Integer = 0
                    Dim amount As Integer = 0
                    Dim mDept As Integer = 0
                    Dim mGroup As Integer = 0
                    Dim val As Decimal = 0
                    Dim i_id As String()
                    Dim convertAmount As Integer = 0
                    ' For example, an id of "txt_5" splits into "txt" and "5", so pos is 5. That
                    ' is the row index the page rendered for that input.
                    id = Request.Params("id")
                    qtyValue = Request.Params("Qty")
                    mDept = CInt(Request.Params("mDept"))
                    i_id = id.Split("_"c)
                    pos = CInt(i_id(1))
                    mGroup = CInt(Request.Params("mGroup"))

                    ' An empty Qty means zero. A non-numeric Qty also leaves val at its initial 0.
                    If qtyValue = "" Then
                        val = 0
                    Else
                        If IsNumeric(qtyValue) Then
                            val = CDec(qtyValue)
                        End If
                    End If

                    Dim cGroupMeterial As String = ""
                    Dim materialList As New List(Of MaterialWithDocDetail_Data)

                    ' Rebuilds the same material ID list the page was rendered from, so pos points
                    ' at the same item in materialList.
                    cGroupMeterial = GroupOfMeterialListForMultiAddMaterials(mGroup, mDept, resultText)

                    If objInv.MaterialWithDocDetail_ListSelectMaterialDetail(cGroupMeterial, docData, materialList, resultText) AndAlso materialList.Count > 0 Then

                        ' Applies the new amount to the item in memory, then writes only that one
                        ' item to the database.
                        objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailForTransferRequest(materialList(pos), val)

                        objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(materialList(pos), docData, False, resultText)

                    End If

                End If


            Else

                ' Groups are filled first because the departments depend on the selected group,
                ' and the material ID list depends on both selections.
                LoadMaterialGroup(docData)
                LoadMeterialDept(docData, ddlMaterialGroup.SelectedValue)

                Dim stringGroupMeterial As String = ""

                stringGroupMeterial = GroupOfMeterialListForMultiAddMaterials(ddlMaterialGroup.SelectedValue, ddlMaterialDept.SelectedValue, resultText)
                ShowReport(stringGroupMeterial, docData, 1)

            End If

        End If

        ' ddlDisplay is posted by the pager's onchange submit inside the rendered table. It is
        ' read from the raw form because the select is plain HTML, not a server control.
        If Request.Form("ddlDisplay") IsNot Nothing Then
            If IsNumeric(Request.Form("ddlDisplay")) Then

                Dim displayPageBF As Integer = 0
                Dim displayPageAf As Integer = 0

                If IsNumeric(hdfDisplayCurrentPage.Value) Then
                    displayPageBF = CInt(hdfDisplayCurrentPage.Value)
                Else
                    displayPageBF = 0
                End If

                displayPageAf = CInt(Request.Form("ddlDisplay"))

                ' Re-renders only when the page actually changes. For example,
                ' hdfDisplayCurrentPage 1 and ddlDisplay 2 renders page 2. The document is
                ' reloaded first because docData is new on every request.
                If displayPageBF <> displayPageAf Then
                    LoadNewDocument(documentShopID, documentID, documentTypeID, resultText)
                    Dim stringGroupMeterial As String = ""
                    stringGroupMeterial = GroupOfMeterialListForMultiAddMaterials(ddlMaterialGroup.SelectedValue, ddlMaterialDept.SelectedValue, resultText)
                    ShowReport(stringGroupMeterial, docData, displayPageAf)

                End If


            End If

        End If

    End Sub


    ''' <summary>
    ''' Reads label text from Resources\Language02.xml by section and position. GetLangText supplies
    ''' the built-in fallback when an entry is missing. Any exception is swallowed, which leaves the
    ''' remaining labels and msgCheckHQ unchanged.
    ''' </summary>
    Sub SetLanguage()

        Try

            Dim index As Integer = 0
            Dim sPath As String = ""
            Dim filename As String = "Language02.xml"
            sPath = Request.PhysicalApplicationPath
            sPath = (sPath & "\Resources\")
            sPath = (sPath & filename)

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10009, 1, -1, langID, sPath)
            btnClosewindow.InnerText = ListLangData(2).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10009, 2, -1, langID, sPath)
            lb1.Text = ListLangData(0).Lang


            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10009, 3, -1, langID, sPath)
            lblMaterialCode.Text = ListLangData(0).Lang
            lblMaterialName.Text = ListLangData(1).Lang
            lblAmount.Text = ListLangData(2).Lang
            lblUnitName.Text = ListLangData(3).Lang
            lblStock.Text = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 6, "Stock")
            lblOrderAmount.Text = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 16, "Order Amount")
            cmdSaveMaterial.InnerText = ClsWebInventory.InventoryUtil.GetLangText(ListLangData, 15, "บันทึกวัตถุดิบ")

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10005, 5, -1, langID, sPath)

            msgCheckHQ = ListLangData(4).Lang

        Catch ex As Exception


        End Try

    End Sub


    ''' <summary>
    ''' Builds the whole material table as HTML. Row i carries the inputs txt_i, hdf_m_i and
    ''' hdf_mid_i, plus hdf_st_i from RetrieveCurrentStockString, and SaveMultiMaterial reads these
    ''' back by the same index. Only rows on the requested page are emitted.
    ''' </summary>
    Sub ShowReport(ByVal groupOfMaterialID As String, ByVal docData As Document_Data, ByVal displayPage As Integer)

        Dim tempstr As String = ""
        Dim i As Integer

        Dim pNext As Integer = 0
        Dim ppage As Integer = 0
        Dim node As Integer = 0

        Dim pGoTo As Integer = 0
        Dim numrow As Integer = 0
        Dim mGroup As Integer = 0
        Dim mDept As Integer = 0
        Dim roundNo As Integer = 0

        Dim invLocationID As Integer = 0
        Dim m As Integer = 0

        ' The page size is fixed at 1000 rows.
        Dim recordPerpage As Integer = 1000
        Dim totalValue As Int32 = 0
        Dim totalPage As Int32 = 0

        Dim startPage As Integer = 0
        Dim endPage As Integer = 0

        Dim resulttext As String = ""

        Dim materialList As List(Of MaterialWithDocDetail_Data) = ListSelectMaterialDetail(groupOfMaterialID, resulttext)

        Dim materialOrderAmountList As New List(Of MaterialWithDocDetail_Data)
        Dim hasOrderAmountDocument As Boolean

        ' The order-amount column and its list appear only for prefinish documents (type 12) whose
        ' type property has an order-amount document.
        If (docData.DocumentType = 12 _
            And docData.DocumentTypeProperty.HasOrderAmountDocumentForPrefinish) = True Then
            hasOrderAmountDocument = True
            objInv.MaterialWithDocDetail_ListSelectMaterialDetail(groupOfMaterialID, docOrderAmountData, materialOrderAmountList, resulttext)
        Else
            hasOrderAmountDocument = False

        End If

        ' Current stock is queried from the first day of the current month through today.
        Dim datestr As Date = New Date(Now.Year, Now.Month, 1)
        Dim dt As DataTable

        Dim enddate As Date = New Date(Now.Year, Now.Month, Now.Day)

        ' If the stock query fails, the table is empty, so RetrieveCurrentStockString returns ""
        ' for every row. The stock cell is then blank and carries no hdf_st_ field.
        Try
            dt = ClsWebInventory.Documents.CreateDummyCurrentStockByMaterial(objDB, objCnn, datestr, enddate, docData.DocumentInventoryID, groupOfMaterialID)
        Catch ex As Exception
            dt = New DataTable
        End Try

        Dim pageAction As String = ""

        pageAction = requestFormID & ".aspx?selMaterial=1&ModeEdit=1&Action=" & ActionForm.LoadNewDocument & pms_url

        Dim html As New Text.StringBuilder()
        Dim ClassName As String = ""
        Dim val As Integer = 0

        html.Append("<table class=""adminlist"" cellspacing""1"">")
        html.Append("<thead>")
        html.Append("<tr style=""height:30px;"">")
        html.Append("<th style=""width:5%;"">#</th>")
        html.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & lblMaterialCode.Text & "</th>")
        html.Append(" <th nowrap=""nowrap"">" & lblMaterialName.Text & "</th>")
        html.Append(" <th nowrap=""nowrap"" style=""width:10%;"">" & lblStock.Text & "</th>")
        If hasOrderAmountDocument Then
            html.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & lblOrderAmount.Text & "</th>")
        End If
        html.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & lblAmount.Text & "</th>")
        html.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & lblUnitName.Text & "</th>")
        html.Append("</tr>")
        html.Append("<thead>")
        html.Append("<tbody>")

        If materialList.Count > 0 Then

            totalValue = materialList.Count
            ' For example, 2500 materials give Ceiling(2.5) = 3 pages. Page 2 covers rows
            ' 1000–1999 and page 3 covers rows 2000–2499.
            totalPage = CInt(Math.Ceiling(totalValue / recordPerpage))

            ' A requested page past the end is clamped to the last page.
            If displayPage > totalPage Then
                displayPage = totalPage
                startPage = (totalPage - 1) * recordPerpage
            Else
                startPage = (displayPage - 1) * recordPerpage
            End If

            ' On the last page the end is the final index, so a partial page does not run past the
            ' list.
            If displayPage = totalPage Then
                endPage = totalValue - 1
            Else
                endPage = (startPage + (recordPerpage - 1))
            End If

            ' Stores the count of the whole list, not just this page. SaveMultiMaterial loops over
            ' that many row indexes.
            hdfTotalrecord.Value = materialList.Count
            hdfDisplayCurrentPage.Value = displayPage

            For i = startPage To endPage

                ' Rows alternate between the row1 and row0 classes.
                If val = 0 Then
                    html.Append("<tr class=""row1"" >")
                    val = 1
                Else
                    html.Append("<tr class=""row0"" >")
                    val = 0
                End If

                ' The row number shown is i + 1, so it stays 1-based and continues across pages
                ' (1001 on page 2).
                html.Append("<td style=""text-align:center;"">" & i + 1 & ".</td>")
                html.Append("<td>" & materialList(i).MaterialData.MaterialCode & "</a></td>")
                html.Append("<td>" & materialList(i).MaterialData.MaterialName & "</td>")

                tempstr = RetrieveCurrentStockString(dt, docData, materialList(i).MaterialData.MaterialID, materialList(i).MaterialData.AddUnitLargeID, docData.DocumentInventoryID, i)

                html.Append("<td style=""text-align:center;"">" & tempstr & "</td>")

                If hasOrderAmountDocument And materialOrderAmountList.Count > 0 Then

                    ' A zero amount shows as an empty box. The hidden baseline still holds the
                    ' formatted zero, for example "0.00".
                    If materialOrderAmountList(i).Amount <> 0 Then
                        tempstr = materialOrderAmountList(i).Amount.ToString(materialFormat, InvC)
                    Else
                        tempstr = ""
                    End If

                    html.Append("<td style=""text-align:center;"">" _
                                & "<input class=""txtMV"" name=""txt_OrderAmount" & i & """ type=""text"" id=""txt_OrderAmount" & i & """ style=""width:100%;"" value=""" + tempstr + """>" _
                                & "<input name=""hdf_m_OrderAmount" & i & """ type=""hidden"" id=""hdf_m_OrderAmount" & i & """ value=""" & materialOrderAmountList(i).Amount.ToString(materialFormat, InvC) & """>" _
                                & "<input name=""hdf_mid_OrderAmount" & i & """ type=""hidden"" id=""hdf_mid_OrderAmount" & i & """ value=""" & materialOrderAmountList(i).MaterialData.MaterialID & """>" _
                                & "</td>")


                End If

                If materialList(i).Amount <> 0 Then
                    tempstr = materialList(i).Amount.ToString(materialFormat, InvC)
                Else
                    tempstr = ""
                End If

                ' hdf_m_ holds the amount as rendered. SaveMultiMaterial updates only rows whose
                ' entered value differs from it.
                html.Append("<td style=""text-align:center;"">" _
                            & "<input class=""txtMV"" name=""txt_" & i & """ type=""text"" id=""txt_" & i & """ style=""width:100%;"" value=""" + tempstr + """>" _
                            & "<input name=""hdf_m_" & i & """ type=""hidden"" id=""hdf_m_" & i & """ value=""" & materialList(i).Amount.ToString(materialFormat, InvC) & """>" _
                            & "<input name=""hdf_mid_" & i & """ type=""hidden"" id=""hdf_mid_" & i & """ value=""" & materialList(i).MaterialData.MaterialID & """>" _
                            & "</td>")

                html.Append("<td>" & materialList(i).UnitData.UnitLargeName & "</td>")
                html.Append("</tr>")


            Next


        End If

        html.Append("</tbody>")
        html.Append("<tfoot>")
        html.Append("<tr>")
        html.Append("<td colspan=""6"">")
        html.Append("<div class=""pagination"">")
        ' Changing the select submits the form. Page_Load then reads ddlDisplay.
        html.Append("<select name=""ddlDisplay"" id=""ddlDisplay"" style=""width:50px;"" onchange=""submit()"">")

        ' With an empty list, totalPage stays 0, so the pager has no options.
        For num As Integer = 1 To totalPage
            If num = displayPage Then
                html.Append("<option value=""" & num & """ selected=""selected"">" & num & "</option>")
            Else
                html.Append("<option value=""" & num & """>" & num & "</option>")
            End If

        Next

        html.Append("</select>")
        html.Append("</div>")
        html.Append("</td>")
        html.Append("</tr>")
        html.Append("</tfoot>")
        html.Append("</table>")

        ' The finished markup replaces the contents of the responseText element.
        responseText.InnerHtml = html.ToString


    End Sub

    ''' <summary>
    ''' The branch is chosen by docTypeID. For type 12 the prefinish document replaces docData and
    ''' supplies the order-amount companion when one exists. Otherwise LoadDocumentDetail fills
    ''' docData and the hidden ID fields, which are written whether or not the load succeeds.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByVal docTypeID As Integer, ByRef resultText As String) As Boolean

        docOrderAmountData = New Document_Data

        If docTypeID = 12 Then

            Dim _prefinishData As New PrefinishDocument_Data()

            ' docData's current IDs are passed along with the requested ones.
            If objInv.PrefinishDocument_LoadPrefinishDocument(DocID, ShopID, docData.DocumentID, docData.DocumentShopID, _prefinishData, resultText) = False Then
                Return False
            Else

                docData = _prefinishData.PrefinishDocument

                If _prefinishData.HasOrderAmountPrefinishDocument Then
                    docOrderAmountData = _prefinishData.OrderAmountForPrefinishDocument
                End If
                Return True
            End If

        Else
            If objInv.LoadDocumentDetail(DocID, ShopID, False, docData.DocumentID, docData.DocumentShopID, docData, resultText) Then
                hdfDocumentID.Value = docData.DocumentID
                hdfDocumentShopID.Value = docData.DocumentShopID

                Return True
            Else
                hdfDocumentID.Value = docData.DocumentID
                hdfDocumentShopID.Value = docData.DocumentShopID
                Return False
            End If
        End If


    End Function

    ''' <summary>
    ''' Both connections were created at declaration, so Close can be called even when the HQ
    ''' connection was never opened.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
        objCnnHQ.Close()
    End Sub


    ''' <summary>
    ''' Lists the materials in the given comma-separated ID list against the current docData. If the
    ''' listing fails, the list comes back empty and the reason is in resultText.
    ''' </summary>
    Function ListSelectMaterialDetail(ByVal groupOfMaterialID As String, ByRef resultText As String) As List(Of MaterialWithDocDetail_Data)

        Dim materialList As List(Of MaterialWithDocDetail_Data) = New List(Of MaterialWithDocDetail_Data)
        objInv.MaterialWithDocDetail_ListSelectMaterialDetail(groupOfMaterialID, docData, materialList, resultText)

        Return materialList

    End Function


    ''' <summary>
    ''' Joins the IDs of materials in the given group and department with commas. For example, IDs
    ''' 4, 7 and 9 give "4,7,9". A failed lookup gives "-1", and a successful lookup with no
    ''' materials gives "". Prefinish documents (DocumentType 12) use the prefinish lister.
    ''' </summary>
    Function GroupOfMeterialListForMultiAddMaterials(ByVal materialGroupID As Integer, ByVal materialDept As Integer, ByRef resultText As String) As String

        Dim blnResult As Boolean

        Dim materialList As List(Of ListMaterialDetail_Data) = New List(Of ListMaterialDetail_Data)

        Dim StrMaterialIDList As String = ""

        If docData.DocumentType = 12 Then
            blnResult = objInv.Material_ListPrefinishMaterial(materialGroupID, materialDept, docData, materialList, resultText)
        Else
            blnResult = objInv.Material_ListMaterial(materialGroupID, materialDept, docData, materialList, resultText)
        End If

        If blnResult Then
            If materialList.Count > 0 Then
                For i As Integer = 0 To materialList.Count - 1
                    If StrMaterialIDList = "" Then
                        StrMaterialIDList = materialList(i).MaterialID.ToString
                    Else
                        StrMaterialIDList += "," & materialList(i).MaterialID.ToString
                    End If
                Next
            End If
        Else
            StrMaterialIDList = "-1"
        End If

        Return StrMaterialIDList
    End Function


    ''' <summary>
    ''' Fills the group dropdown using the lister chosen by the query-string documentTypeID. An
    ''' empty or failed result leaves a single "-- Select --" item with value -1.
    ''' </summary>
    Sub LoadMaterialGroup(ByVal docData As Document_Data)

        Dim ddlMaterialGroup_Item As ListItem
        Dim strWorkDate As String = ""
        Dim strResultText As String = ""
        Dim blnResult As Boolean
        Dim materialGroup As New List(Of ListMaterialGroup_Data)

        ddlMaterialGroup.Items.Clear()

        Select Case documentTypeID
            Case 12

                blnResult = objInv.Material_ListPrefinishMaterialGroup(docData, materialGroup, strResultText)

                If blnResult Then
                    If materialGroup.Count > 0 Then
                        For i As Integer = 0 To materialGroup.Count - 1
                            ddlMaterialGroup_Item = New ListItem
                            ddlMaterialGroup_Item.Text = materialGroup(i).MaterialGroupName
                            ddlMaterialGroup_Item.Value = materialGroup(i).MaterialGroupID
                            ddlMaterialGroup.Items.Add(ddlMaterialGroup_Item)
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

                blnResult = objInv.Material_ListMaterialGroup(docData, materialGroup, strResultText)

                If blnResult Then
                    If materialGroup.Count > 0 Then
                        For i As Integer = 0 To materialGroup.Count - 1
                            ddlMaterialGroup_Item = New ListItem
                            ddlMaterialGroup_Item.Text = materialGroup(i).MaterialGroupName
                            ddlMaterialGroup_Item.Value = materialGroup(i).MaterialGroupID
                            ddlMaterialGroup.Items.Add(ddlMaterialGroup_Item)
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
    ''' Fills the department dropdown for the given group, choosing the lister by documentTypeID. An
    ''' empty or failed result leaves a single "-- Select --" item with value -1.
    ''' </summary>
    Sub LoadMeterialDept(ByVal docData As Document_Data, ByVal materialGroupID As Integer)

        Dim ddlMaterialDept_Item As ListItem
        Dim strWorkDate As String = ""
        Dim strResultText As String = ""
        Dim blnResult As Boolean
        Dim materialDept As New List(Of ListMaterialDept_Data)

        ddlMaterialDept.Items.Clear()

        Select Case documentTypeID
            Case 12
                blnResult = objInv.Material_ListPrefinishMaterialDept(materialGroupID, docData, materialDept, strResultText)

                If blnResult Then
                    If materialDept.Count > 0 Then
                        For i As Integer = 0 To materialDept.Count - 1
                            ddlMaterialDept_Item = New ListItem
                            ddlMaterialDept_Item.Text = materialDept(i).MaterialDeptName
                            ddlMaterialDept_Item.Value = materialDept(i).MaterialDeptID
                            ddlMaterialDept.Items.Add(ddlMaterialDept_Item)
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
                blnResult = objInv.Material_ListMaterialDept(materialGroupID, docData, materialDept, strResultText)
                If blnResult Then
                    If materialDept.Count > 0 Then
                        For i As Integer = 0 To materialDept.Count - 1
                            ddlMaterialDept_Item = New ListItem
                            ddlMaterialDept_Item.Text = materialDept(i).MaterialDeptName
                            ddlMaterialDept_Item.Value = materialDept(i).MaterialDeptID
                            ddlMaterialDept.Items.Add(ddlMaterialDept_Item)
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


    End Sub


    ''' <summary>
    ''' On a group change, the document is reloaded (docData is new on each request), departments
    ''' are refilled for the new group, and page 1 is rendered.
    ''' </summary>
    Protected Sub ddlMaterialGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlMaterialGroup.SelectedIndexChanged

        If checkConHQ = False Then Exit Sub

        Dim resultText As String = ""
        Dim datatext As String = ""
        Dim groupMeterial As String = ""

        ' Query-string keys are case-insensitive, so DocumentTypeID reads the same value as
        ' documentTypeID. The string values are converted to Integer for the parameters.
        LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("DocumentTypeID"), resultText)
        LoadMeterialDept(docData, ddlMaterialGroup.SelectedValue)

        groupMeterial = GroupOfMeterialListForMultiAddMaterials(ddlMaterialGroup.SelectedValue, ddlMaterialDept.SelectedValue, resultText)

        ShowReport(groupMeterial, docData, 1)

    End Sub

    ''' <summary>
    ''' On a department change, the departments stay as they are. Only the material ID list and page
    ''' 1 are rebuilt.
    ''' </summary>
    Protected Sub ddlMaterialDept_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlMaterialDept.SelectedIndexChanged

        If checkConHQ = False Then Exit Sub

        Dim resultText As String = ""
        Dim groupMeterial As String = ""

        LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("DocumentTypeID"), resultText)
        groupMeterial = GroupOfMeterialListForMultiAddMaterials(ddlMaterialGroup.SelectedValue, ddlMaterialDept.SelectedValue, resultText)

        ShowReport(groupMeterial, docData, 1)

    End Sub

    ''' <summary>
    ''' Lists the materials for the ID list, sets the amount on the item at updateIndex, then
    ''' persists the whole list. Nothing happens when the list is empty or the listing fails.
    ''' </summary>
    Sub UpdateMaterialWithDocDetailForTransferRequest(ByVal groupOfMaterialID As String, ByVal updateIndex As Integer, ByVal materialAmount As Decimal, ByRef resultText As String)

        Dim materialList As List(Of MaterialWithDocDetail_Data) = New List(Of MaterialWithDocDetail_Data)
        Dim material As MaterialWithDocDetail_Data = New MaterialWithDocDetail_Data

        If objInv.MaterialWithDocDetail_ListSelectMaterialDetail(groupOfMaterialID, docData, materialList, resultText) = True Then
            If materialList.Count > 0 Then
                objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailForTransferRequest(materialList(updateIndex), materialAmount)
                objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(materialList, docData, False, resultText)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as above, but works on a list the caller has already loaded.
    ''' </summary>
    Sub UpdateMaterialWithDocDetailForTransferRequest(ByVal materialList As List(Of MaterialWithDocDetail_Data), ByVal updateIndex As Integer, ByVal materialAmount As Decimal, ByRef resultText As String)

        If materialList.Count > 0 Then
            objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailForTransferRequest(materialList(updateIndex), materialAmount)
            objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(materialList, docData, False, resultText)
        End If

    End Sub

    Protected Sub cmdSaveMaterial_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveMaterial.ServerClick
        SaveMultiMaterial()
    End Sub

    ''' <summary>
    ''' Reloads the document and rebuilds the material list in the same order as the render. It then
    ''' compares each posted row with its hidden baseline, applies changed amounts in memory, and
    ''' persists all of them in one call. Finally it re-renders the current page so the boxes and
    ''' baselines show the saved values.
    ''' </summary>
    Public Sub SaveMultiMaterial()


        Dim id As String = ""
        Dim qtyValue As String = ""
        Dim mDept As Integer = 0
        Dim mGroup As Integer = 0
        Dim materialID As Integer = 0
        Dim preDoc As PrefinishDocument_Data

        Dim resultText As String = ""

        Dim pageAction As String = ""

        pageAction = Request.QueryString("requestFormID") & ".aspx?Action=2" & pms_url

        Dim stringGroupMeterial As String = ""
        Dim formData As String = ""

        Dim enteredAmount As Decimal

        Dim iter As Integer = 0
        Dim row As Integer = 0

        Dim savedAmount As Decimal = 0
        Dim stockAmount As Decimal = 0

        'prefinish
        If Request.QueryString("DocumentTypeID") = "12" Then
            ' For prefinish documents the prefinish data is loaded here directly, so
            ' preDoc.OrderAmountForPrefinishDocument is available for the order-amount list.
            ' docData then becomes the prefinish document.
            objInv.PrefinishDocument_LoadPrefinishDocument(Request.QueryString("DocumentID"), Request.QueryString("DocumentShopID"), docData.DocumentID, docData.DocumentShopID, preDoc, resultText)
            docData = preDoc.PrefinishDocument
        Else
            LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("DocumentTypeID"), resultText)
            ' For other document types preDoc is an empty placeholder.
            preDoc = New PrefinishDocument_Data

        End If

        ' Saves only when the last render listed at least one material.
        If hdfTotalrecord.Value > 0 Then

            mDept = ddlMaterialDept.SelectedValue
            mGroup = ddlMaterialGroup.SelectedValue
            resultText = ""
            ' Uses the same ID list as ShowReport, so posted row index r refers to
            ' materialList(r).
            stringGroupMeterial = GroupOfMeterialListForMultiAddMaterials(mGroup, mDept, resultText)

            Dim materialList As New List(Of MaterialWithDocDetail_Data)
            Dim orderAmountMaterialList As New List(Of MaterialWithDocDetail_Data)

            If objInv.MaterialWithDocDetail_ListSelectMaterialDetail(stringGroupMeterial, docData, materialList, resultText) = False Then

                msgResponse.Text = resultText
                Exit Sub

            End If

            ' The order-amount list is loaded only for prefinish documents with an order-amount
            ' document. A failed load stops the save and shows the reason.
            If docData.DocumentType = 12 And docData.DocumentTypeProperty.HasOrderAmountDocumentForPrefinish AndAlso _
                objInv.MaterialWithDocDetail_ListSelectMaterialDetail(stringGroupMeterial, preDoc.OrderAmountForPrefinishDocument, orderAmountMaterialList, resultText) = False Then

                msgResponse.Text = resultText
                Exit Sub

            End If

            Dim ShowStockAlert As Boolean = False

            ' The stock check applies only to AddReduceStock_New whose document type has
            ' MovementInStock -1. If the lookup throws, the check stays off.
            If requestFormID = "AddReduceStock_New" Then

                Try

                    Dim dt As DataTable = objDB.List("SELECT DISTINCT MovementInStock FROM documenttype WHERE DocumentTypeID=" & CInt(Request.QueryString("DocumentTypeID")), objCnn)

                    If dt.Rows(0)("MovementInStock") = -1 Then

                        ShowStockAlert = True

                    End If

                Catch ex As Exception

                End Try

            End If

            ' Starts as an empty array (upper bound -1) and grows by one entry for each changed
            ' row. These indexes tell the persistence call which items to write.
            Dim MaterialIndex(-1) As Integer


            For row = 0 To hdfTotalrecord.Value - 1

                formData = Request.Form("txt_" & row)
                savedAmount = Request.Form("hdf_m_" & row)
                materialID = Request.Form("hdf_mid_" & row)
                stockAmount = Request.Form("hdf_st_" & row)


                ' A blank or non-numeric box is skipped, so clearing a box does not change the
                ' stored amount.
                If IsNumeric(formData) Then
                    enteredAmount = CDec(formData)

                    ' Text that parses to the same value counts as unchanged. For example, "0"
                    ' against the baseline "0.00" is not saved.
                    If savedAmount <> enteredAmount Then
                        ' For example, stock 5.00 with 7 entered triggers the alert and stops the
                        ' save. Because persistence happens after the loop, nothing is written for
                        ' any row.
                        If enteredAmount > stockAmount And ShowStockAlert = True Then
                            Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "StockAlert", "alert('! สต๊อกสินค้าไม่เพียงพอต่อการปรับสต๊อก กรุณาตรวจสอบสต๊อกสินค้าอีกครั้ง');", True)
                            Exit Sub
                        End If
                        objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailForTransferRequest(materialList(row), enteredAmount)

                        ' Grows the array from length n to n + 1 and stores the row in the new
                        ' last slot. The first change goes to index 0.
                        ReDim Preserve MaterialIndex(MaterialIndex.Length)
                        MaterialIndex(MaterialIndex.Length - 1) = row

                    End If

                End If

            Next

            Dim PrefinishOrderAmountIndex(-1) As Integer

            ' A non-zero Count converts to True, so this block runs only when an order-amount list
            ' was loaded.
            If orderAmountMaterialList.Count Then

                For row = 0 To hdfTotalrecord.Value - 1

                    formData = Request.Form("txt_OrderAmount" & row)
                    savedAmount = Request.Form("hdf_m_OrderAmount" & row)
                    materialID = Request.Form("hdf_mid_OrderAmount" & row)

                    If IsNumeric(formData) Then
                        enteredAmount = CDec(formData)
                        If savedAmount <> enteredAmount Then

                            objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailForTransferRequest(orderAmountMaterialList(row), enteredAmount)

                            ReDim Preserve PrefinishOrderAmountIndex(PrefinishOrderAmountIndex.Length)
                            PrefinishOrderAmountIndex(PrefinishOrderAmountIndex.Length - 1) = row

                        End If
                    End If

                Next


            End If

            ' Prefinish documents persist both lists with their own index arrays through preDoc.
            ' Other documents persist only the changed main items.
            If docData.DocumentType = 12 Then
                objInv.MaterialWithDocDetail_PrefinishWithOrderAmountDocument_UpdateMaterialWithDocDetailToDatabase(materialList, MaterialIndex, orderAmountMaterialList, PrefinishOrderAmountIndex, preDoc, False, resultText)
            Else
                objInv.MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(materialList, MaterialIndex, docData, False, resultText)
            End If


        End If

        ' The document and list are reloaded so the page shows what was saved. The current page is
        ' kept from hdfDisplayCurrentPage.
        LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), Request.QueryString("DocumentTypeID"), resultText)
        stringGroupMeterial = GroupOfMeterialListForMultiAddMaterials(ddlMaterialGroup.SelectedValue, ddlMaterialDept.SelectedValue, resultText)

        ShowReport(stringGroupMeterial, docData, hdfDisplayCurrentPage.Value)

    End Sub

    ''' <summary>
    ''' Finds the material's quantity in the stock table by productid and converts it to the chosen
    ''' unit. It returns a blue span with the amount and unit name, plus the hidden hdf_st_ field
    ''' that SaveMultiMaterial uses for its stock check.
    ''' </summary>
    Function RetrieveCurrentStockString(ByVal dtCurrentStock As DataTable, ByVal docData As Document_Data, ByVal materialID As Integer, ByVal selUnitID As Integer, ByVal ShopID As Integer, ByVal mIndex As Integer) As String

        Dim i As Integer
        Dim outstr As String = ""
        Dim str As String = ""

        Dim mUnitList As New List(Of MaterialUnitForDocDetail_Data)

        Dim defaultUnitLargeID As Integer = 0
        Dim defaultUnitPrice As Decimal = 0
        Dim filter As String = ""

        Dim dtr() As DataRow
        Dim st As Decimal = 0
        Dim cStock As Decimal = 0
        Dim stockstring As String = ""

        ' An empty stock table gives an empty cell with no hdf_st_ field.
        If dtCurrentStock.Rows.Count = 0 Then Return ""

        filter = "productid=" & materialID

        dtr = dtCurrentStock.Select(filter)

        ' When the material has no stock row, st stays 0 and the stock shows as zero.
        If dtr.GetUpperBound(0) >= 0 Then
            st = dtr(0)("qty")
        End If


        mUnitList = objInv.GetMaterialUnitNameForAddUpdateDocDetail(docData, 1, materialID, False, ShopID)

        If mUnitList.Count > 0 Then
            For i = 0 To mUnitList.Count - 1

                ' When a unit ID is given (greater than -1), only the unit with that ID is used.
                ' Otherwise the unit flagged as default is used. If no unit matches, the result is
                ' "".
                If selUnitID > -1 Then
                    If mUnitList(i).UnitLargeID = selUnitID Then

                        defaultUnitLargeID = mUnitList(i).UnitLargeID
                        defaultUnitPrice = mUnitList(i).DefaultPrice
                        ' For example, st 24 with UnitLargeRatio 1 and UnitSmallRatio 12 gives 24
                        ' × 1 / 12 = 2.
                        cStock = (st * mUnitList(i).UnitLargeRatio) / mUnitList(i).UnitSmallRatio
                        stockstring = "<span style=""color:blue;"">" & cStock.ToString(materialFormat, InvC) & " " & mUnitList(i).UnitLargeName & "</span>" & "<input name=""hdf_st_" & mIndex & """ type=""hidden"" id=""hdf_st_" & mIndex & """ value=""" & cStock.ToString(materialFormat, InvC) & """>"

                    End If
                Else
                    If mUnitList(i).IsDefault Then

                        defaultUnitLargeID = mUnitList(i).UnitLargeID
                        defaultUnitPrice = mUnitList(i).DefaultPrice
                        cStock = (st * mUnitList(i).UnitLargeRatio) / mUnitList(i).UnitSmallRatio
                        stockstring = "<span  style=""color:blue;"">" & cStock.ToString(materialFormat, InvC) & " " & mUnitList(i).UnitLargeName & "</span>" & "<input name=""hdf_st_" & mIndex & """ type=""hidden"" id=""hdf_st_" & mIndex & """ value=""" & cStock.ToString(materialFormat, InvC) & """>"

                    End If
                End If

            Next
        End If

        RetrieveCurrentStockString = stockstring

    End Function


End Class
