Imports System.Xml

''' <summary>
''' Builds request XML for a few request types from values stored through the default property and
''' the list properties, and parses reply XML into response arrays that dtResponseXml_ItemData and
''' dtResponseData_PatientIdLists read back. The expected order for a request is Clear_XmlItemData,
''' then the value setters, then Create_PostRequestXml. For a reply it is LoadXmlFile_ApiGetData,
''' then the reading properties. Every function and sub here traps errors with On Error GoTo
''' PROC_ERR, and a function then returns the default of its return type (Nothing, 0 or False)
''' instead of raising. Values stay in the fields until the next call of the same kind replaces
''' them.
''' </summary>
Public Class Cls_OrcaWebApi
    ''' <summary>
    ''' ReDim with these constants gives indices 0 to the constant, one element more than the number
    ''' itself. Most readers fill from 1 and leave index 0 empty.
    ''' </summary>
    Private Const cnORWEBAPI_XML_MAX_RECORD_COUNT = 999        'データセットのレコード数
    ''' <summary>
    ''' Child item arrays on both the request and the reply side run 0-999. That is why item ids and
    ''' response ids up to 993 fit.
    ''' </summary>
    Private Const cnORWEBAPI_XML_MAX_ITEM_COUNT = 999           'データセットの子レコード数
    ''' <summary>
    ''' Item-name positions per request record, 0-999. Set_PostXmlRecordItemName fills them from 1.
    ''' </summary>
    Private Const cnORWEBAPI_MAX_ITEM_DATA_COUNT = 999          'データセットのデータ項目数
    Private Const cnORWEBAPI_RESPONSE_XML_DATA_ITEM_COUNT = 9999 'レスポンスXMLファイルデータのデータ数
    Private Const cnORWEBAPI_XML_FILE_MAX_ROWS = 9999           'Xmlファイルの行数
    Private Const cnORWEBAPI_EXPORT_FILE_REQUEST_API_CMD_MAX_COUNT = 9999   'リクエストXMLファイルの制御記録数
    ''' <summary>
    ''' Reply insurance slots 0-20. The reader fills slots from 1, so 20 insurance children fit.
    ''' </summary>
    Private Const cnORWEBAPI_HEALTH_INSURANCE_INFO_MAX_COUNT = 20           '保険情報数
    ''' <summary>
    ''' Public-insurance entries 0-3. Reply entries are filled 1-3, and
    ''' Check_PostData_PublicInsuranceInfoSetStauts inspects request entries 1-3.
    ''' </summary>
    Private Const cnORWEBAPI_PUBLIC_INSURANCE_INFO_MAX_COUNT = 3            '公費情報数
    ''' <summary>
    ''' Disease input entries 0-99. A record's intSetDataNo chooses one of them.
    ''' </summary>
    Private Const cnORWEBAPI_BYOMEI_DATA_MAX_COUNT = 99             '病名情報数
    Private Const cnORWEBAPI_ORDER_SYOHO_DATA_MAX_COUNT = 99        '処方情報数
    Private Const cnORWEBAPI_ORDER_MEISAI_DATA_MAX_COUNT = 99       '明細情報数
    Private Const cnORWEBAPI_MEAL_INFO_MAX_COUNT = 3                '食事情報数
    Private Const cnORWEBAPI_ADL_INFO_MEDICAL_MAX_COUNT = 60        'ADL情報の医療区分要素数
    Private Const cnORWEBAPI_ADL_INFO_ADL_MAX_COUNT = 10            'ADL情報のADL要素数
    ''' <summary>
    ''' Sizes both the request patient ID list and the type 106 reply rows as 0-99, so 100 IDs.
    ''' </summary>
    Private Const cnORWEBAPI_PATIENT_ID_LIST_DATA_MAX_COUNT = 99    '患者ID一覧データ数
    ''' <summary>
    ''' Type 105 reply rows run 0-999, a larger table than the type 106 rows.
    ''' </summary>
    Private Const cnORWEBAPI_UPDATE_PATIENT_LIST_DATA_MAX_COUNT = 999  '更新があった患者一覧データ数

    '↓オンエラーで出力するテキスト
    Private strOwaOnErrMsgText As String = ""
    '↓XMLファイルのテキストデータ
    Private strOwaGetXmlText As String = ""
    ''' <summary>
    ''' Reset to 0 at the start of LoadXmlFile_ApiGetData and again at each header read. Only a
    ''' numeric Api_Result changes it.
    ''' </summary>
    Private intOwaApiGetErrCode As Integer = 0
    Private strOwaApiGetErrMsg As String = ""
    ''' <summary>
    ''' These fields carry the "012" public-insurance entry from
    ''' Get_ApiResultXml_PatientInfo_PublicInsuranceInfo to the health-insurance loop while one
    ''' reply is read.
    ''' </summary>
    Private bolOwaGetKohInfSeihoSetFlag As Boolean = False
    ''' <summary>
    ''' Slot number 1-20 whose public-insurance entry had class "012". It stays 0 until such an
    ''' entry is seen after the last reset.
    ''' </summary>
    Private intOwaGetKohInfSeihoSetHknNo As Integer = 0
    ''' <summary>
    ''' Entry number 1-3 of that public-insurance entry within its slot.
    ''' </summary>
    Private intOwaGetKohInfSeihoSetKohNo As Integer = 0
    Private intOwaExHknCombiNoOkikaeHknNo As Integer = 0
    ''' <summary>
    ''' Used only to replace "?" in the two whole-address lines of a reply.
    ''' </summary>
    Private clsFuncChar As New Cls_FuncChar
    ''' <summary>
    ''' Item data is indexed by response id. Insurance slots 1-20 each hold public-insurance entries
    ''' 1-3.
    ''' </summary>
    Private udtOrwebapiResponseXml As tpORWEBAPI_RESPONSE_XML_DATA
    ''' <summary>
    ''' Rows for the type 105 and 106 replies, each row indexed by response id 101-105. They are
    ''' reallocated only when a reply contains Patient_Information, so otherwise the rows of the
    ''' last list reply stay readable.
    ''' </summary>
    Private udtOrwebapiResponsePatientIdList() As tpORWEBAPI_PATIENT_ID_LIST_DATA
    ''' <summary>
    ''' Request records 0-999 in output order. Record 0 names the root, and the loop in
    ''' Create_PostRequestXml stops at the first record whose name is empty.
    ''' </summary>
    Private udtOrwebapiPostXmlData() As tpORWEBAPI_POST_XML_DATA
    ''' <summary>
    ''' Request values indexed by item id 0-999, e.g. 191 for Base_StartDate. Create_PostRequestXml
    ''' reads them for every rendered item whose name maps to an id.
    ''' </summary>
    Private udtOrwebapiXmlItemData() As tpORWEBAPI_XML_ITEM_DATA
    ''' <summary>
    ''' Disease input entries 0-99, each with items indexed by item id 231-238. A
    ''' Disease_Information_child record reads the entry given by its intSetDataNo.
    ''' </summary>
    Private udtOrwebapiXmlByomeiData() As tpORWEBAPI_BYOMEI_DATA
    ''' <summary>
    ''' Public-insurance input entries 0-3 with items indexed by item id. Item 70
    ''' (PublicInsurance_Class) decides whether an entry is written and whether the whole section is
    ''' written.
    ''' </summary>
    Private udtOrwebapiXmlKouhiInfo() As tpORWEBAPI_KOUHI_INFO_DATA
    ''' <summary>
    ''' Patient IDs 0-99 for the type 106 request, staged in order until the first empty entry.
    ''' </summary>
    Private udtOrwebapiXmlPatientIdLists() As tpORWEBAPI_XML_PATIENT_ID_LIST
    ''' <summary>
    ''' Staging list of records built per request type. The second pass of InitSet_PostXmlRecord
    ''' copies it into udtOrwebapiPostXmlData and leaves out filtered records.
    ''' </summary>
    Private udtOrwebapiSetRecordData() As tpORWEBAPI_XML_SET_RECORD_DATA

    '--------------------------------------------------------------------------------------------
    '　型定義
    '--------------------------------------------------------------------------------------------
    Private Enum enORWEBAPI_POST_RECORD_TAG_TYPE As Integer
        ''' <summary>
        ''' rcttOPEN writes the opening tag and items, and a later rcttCLOSE record with the same
        ''' name closes it. rcttOPEN_CLOSE writes both tags itself.
        ''' </summary>
        rcttOPEN = 0
        ''' <summary>
        ''' Records of this type get no item names in Set_PostXmlRecordItemName and render as a bare
        ''' closing tag.
        ''' </summary>
        rcttCLOSE = 1
        rcttOPEN_CLOSE = 2
    End Enum

    Private Structure tpORWEBAPI_ADL_DATA
        Dim udtItemData() As tpORWEBAPI_XML_ITEM_DATA
    End Structure

    ''' <summary>
    ''' One disease input entry, with items indexed by item id, e.g. 231 for Disease_Code.
    ''' </summary>
    Private Structure tpORWEBAPI_BYOMEI_DATA
        Dim udtItemData() As tpORWEBAPI_XML_ITEM_DATA
    End Structure

    ''' <summary>
    ''' One reply insurance slot: items under response ids 151-165, and public-insurance entries 1-3
    ''' created by the public-insurance reader.
    ''' </summary>
    Private Structure tpORWEBAPI_HOKEN_INFO_DATA
        Dim udtItemData() As tpORWEBAPI_XML_ITEM_DATA
        Dim udtKouhiInfoData() As tpORWEBAPI_KOUHI_INFO_DATA
    End Structure

    ''' <summary>
    ''' Used on both sides. In request entries the index is the item id (70-76 and 62). In reply
    ''' entries it is the response id (170-177).
    ''' </summary>
    Private Structure tpORWEBAPI_KOUHI_INFO_DATA
        Dim udtItemData() As tpORWEBAPI_XML_ITEM_DATA
    End Structure

    Private Structure tpORWEBAPI_ORDER_MEISAI_DATA
        Dim udtItemData() As tpORWEBAPI_XML_ITEM_DATA
    End Structure

    ''' <summary>
    ''' One row of a list reply, indexed by response id 101-105, e.g. 101 for Patient_ID.
    ''' </summary>
    Private Structure tpORWEBAPI_PATIENT_ID_LIST_DATA
        Dim udtItemData() As tpORWEBAPI_XML_ITEM_DATA
    End Structure

    ''' <summary>
    ''' strRecordKeyNo is a dash-separated level key whose length sets the indentation. intSetDataNo
    ''' selects the public-insurance or disease entry that supplies a child record's values.
    ''' </summary>
    Private Structure tpORWEBAPI_POST_XML_DATA
        Dim strRecordKeyNo As String
        Dim strRecordName As String
        ''' <summary>
        ''' Filled by Create_PostRequestXml with this record's rendered items. It stays empty for
        ''' close records and for array records.
        ''' </summary>
        Dim strRecordData As String
        ''' <summary>
        ''' Holds an enORWEBAPI_POST_RECORD_TAG_TYPE value stored as Integer.
        ''' </summary>
        Dim intTagType As Integer
        Dim intSetDataNo As Integer
        ''' <summary>
        ''' Item-name positions 0-999 with names from 1. The first empty name ends both the filling
        ''' and the rendering.
        ''' </summary>
        Dim udtItemData() As tpORWEBAPI_POST_XML_DATA_ITEM
    End Structure

    Private Structure tpORWEBAPI_POST_XML_DATA_ITEM
        Dim strItemName As String
        Dim strItemData As String
    End Structure

    ''' <summary>
    ''' The single reply store: header (1-3), patient (101-105) and address (110-114) fields by
    ''' response id, plus insurance slots 0-20.
    ''' </summary>
    Private Structure tpORWEBAPI_RESPONSE_XML_DATA
        Dim udtItemData() As tpORWEBAPI_XML_ITEM_DATA
        Dim udtHokenInfoData() As tpORWEBAPI_HOKEN_INFO_DATA
    End Structure

    Private Structure tpORWEBAPI_SYOKU_DATA
        Dim udtItemData() As tpORWEBAPI_XML_ITEM_DATA
    End Structure

    ''' <summary>
    ''' Wrapper so item tables are arrays of structures. An unset entry holds Nothing, which VB
    ''' string comparison treats as equal to "".
    ''' </summary>
    Private Structure tpORWEBAPI_XML_ITEM_DATA
        Dim strItemData As String
    End Structure

    Private Structure tpORWEBAPI_XML_PATIENT_ID_LIST
        Dim strItemData As String
    End Structure

    ''' <summary>
    ''' One staging record. intRecordTagType holds an enum value, and intSetDataNo holds the entry
    ''' index the rendered record will read.
    ''' </summary>
    Private Structure tpORWEBAPI_XML_SET_RECORD_DATA
        Dim strSetRecordKeyNo As String
        Dim strSetRecordName As String
        Dim intRecordTagType As Integer
        Dim intSetDataNo As Integer
    End Structure
    '--------------------------------------------------------------------------------------------
    '　プロパティ定義
    '--------------------------------------------------------------------------------------------
    '**********************************************
    '*　機能　：　APIリクエストの実行結果コード
    '*　引数　：　1 - nnnn
    '*　戻値　：　
    '**********************************************
    Public Property pmApiGetErrCode As Integer
        Get
            ' Filled by Get_ApiResultXml_ApiResult. Assigning this property changes nothing,
            ' because its Set block is empty.
            Return intOwaApiGetErrCode
        End Get
        Set(value As Integer)
        End Set
    End Property
    '**********************************************
    '*　機能　：　APIリクエストの実行結果メッセージ
    '*　引数　：　1 - nnnn
    '*　戻値　：　
    '**********************************************
    Public Property pmApiGetErrMsg As String
        Get
            ' Set together with the error code, and only when Api_Result is numeric. Assignments
            ' are ignored because the Set block is empty.
            Return strOwaApiGetErrMsg
        End Get
        Set(value As String)
        End Set
    End Property
    '**********************************************
    '*　機能　：　APIレスポンスXMLファイルのテキストデータ
    '*　引数　：　1 - nnnn
    '*　戻値　：　
    '**********************************************
    Public Property pmGetXmlFileText As String
        Get
            ' Assignments are ignored because the Set block is empty.
            Return strOwaGetXmlText
        End Get
        Set(value As String)
        End Set
    End Property
    '**********************************************
    '*　機能　：　XmlDataをセットする - データ項目
    '*　引数　：　1 - Xmlデータ項目ID番号
    '*　戻値　：　
    '**********************************************
    Default Public Property dtXmlItemData(ByVal intItemId As Integer) As String
        Get
            ' The index is an item id, e.g. 1 for Patient_ID or 52 for InsuranceProvider_Class, in
            ' the range 0-999. There is no error handler here: before Clear_XmlItemData the array
            ' is Nothing, and the exception reaches the caller.
            dtXmlItemData = udtOrwebapiXmlItemData(intItemId).strItemData
        End Get
        Set(ByVal value As String)
            ' The setter also raises when called before Clear_XmlItemData or with an index outside
            ' 0-999. Values remain until the next Clear_XmlItemData, so a value set for one
            ' request is also written into any later request whose records name the same item.
            udtOrwebapiXmlItemData(intItemId).strItemData = value
        End Set
    End Property
    '**********************************************
    '*　機能　：　XmlDataをセットする（xmlリストデータ項目 - 患者一覧）
    '*　引数　：　1 - XmlリストデータNo　2 - Xmlデータ項目Id番号　
    '*　戻値　：　
    '**********************************************
    Public Property dtXmlItemPatientIdLists(ByVal intListNo As Integer) As String
        Get
            ' Entries run 0-99. The request stops at the first empty entry, so fill from 0 without
            ' gaps.
            dtXmlItemPatientIdLists = udtOrwebapiXmlPatientIdLists(intListNo).strItemData
        End Get
        Set(ByVal value As String)
            ' Setting an entry to "" cuts the request list there, and entries after it are not
            ' sent.
            udtOrwebapiXmlPatientIdLists(intListNo).strItemData = value
        End Set
    End Property
    '**********************************************
    '*　機能　：　レスポンスデータをセットする（リストデータ項目 - 患者一覧）
    '*　引数　：　1 - XmlリストデータNo　2 - Xmlデータ項目Id番号　
    '*　戻値　：　
    '**********************************************
    Public Property dtResponseData_PatientIdLists(ByVal intListNo As Integer, ByVal intXmlDataId As Integer) As String
        Get
            ' The first index is the row, 0-based in reply order. The second is the response id
            ' 101-105, not the item id. Filled by the type 105 or type 106 reader.
            dtResponseData_PatientIdLists = udtOrwebapiResponsePatientIdList(intListNo).udtItemData(intXmlDataId).strItemData
        End Get
        Set(ByVal value As String)
            ' Rows exist only after a type 105 or 106 reply that contained Patient_Information.
            ' There are 100 rows after type 106 and 1000 after type 105, and an index beyond them
            ' raises to the caller.
            udtOrwebapiResponsePatientIdList(intListNo).udtItemData(intXmlDataId).strItemData = value
        End Set
    End Property


    '**********************************************
    '*　機能　：　APIのリクエストタイプ番号からURLに設定する文字列を取得する
    '*　引数　：　1 - APIのリクエストタイプ番号
    '*　戻値　：　URL文字列
    '**********************************************
    Public Function Get_ApiRequestTypeToApiUrl(intReqType As Integer) As String
        ' Any error makes the function return Nothing rather than "".
        On Error GoTo PROC_ERR
        Dim strUrl As String = ""

        ' Types 101 and 102 share one path, so register and cancel differ only in the request
        ' body. Types 103, 104 and any unlisted type give "".
        Select Case intReqType
            Case 1
                strUrl = "/api01rv2/patientgetv2"
            Case 101, 102
                '受付
                strUrl = "/orca11/acceptmodv2"
            Case 105
                '患者一覧取得
                strUrl = "/api01rv2/patientlst1v2"
            Case 106
                '複数の患者取得
                strUrl = "/api01rv2/patientlst2v2"
            Case 103
            Case 104
        End Select
        Return strUrl
PROC_ERR:
    End Function

    '**********************************************
    '*　機能　：　リクエストタイプ番号からXMLレスポンスファイルのレコード名を取得する
    '*　引数　：　1 - リクエストタイプ番号
    '*　戻値　：　レコード名
    '**********************************************
    Private Function Get_ResponseXml_RequestTypeToRootRecordName(intReqType As Integer) As String
        On Error GoTo PROC_ERR
        Dim strRecName As String = ""

        ' These are the record names LoadXmlFile_ApiGetData looks for inside a reply and
        ' CreateXmlData_ErrMessage writes into its error reply. Type 102 shares "acceptres" with
        ' 101. Unlisted types give "".
        Select Case intReqType
            Case 101, 102
                strRecName = "acceptres"
            Case 1
                strRecName = "patientinfores"
            Case 105
                strRecName = "patientlst1res"
            Case 106
                strRecName = "patientlst2res"
            Case 103
            Case 104
        End Select
        Return strRecName
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Public Sub Clear_ResponseXmlData()
        On Error GoTo PROC_ERR
        ' Only the header, patient and address items and empty slots 0-20 are recreated. Slot item
        ' arrays and public-insurance entries come later from the insurance reader, and the list
        ' rows in udtOrwebapiResponsePatientIdList are not touched.
        With udtOrwebapiResponseXml
            ReDim .udtItemData(cnORWEBAPI_XML_MAX_ITEM_COUNT)
            ReDim .udtHokenInfoData(cnORWEBAPI_HEALTH_INSURANCE_INFO_MAX_COUNT)
        End With
' Execution reaches this label on success too, so the sub simply ends either way.
PROC_ERR:
    End Sub
    '**********************************************
    '*　機能　：　
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Public Function Get_XmlItemIdToItemName(intXmlItemId As Integer) As String
        On Error GoTo PROC_ERR
        Dim strItemName As String = ""

        ' Unknown ids, including 0, give "". Some names appear under two ids: Medical_Uid (204 and
        ' 993), ID (511 and 517) and Evaluation_Daily (513 and 518). Get_XmlItemNameToItemId scans
        ' upward, so each of these names maps back to the lower id.
        Select Case intXmlItemId
            ' Ids 991-993 are the common header fields read by Get_ApiResultXml_ApiResult.
            Case 991
                strItemName = "Api_Result"
            Case 992
                strItemName = "Api_Result_Message"
            Case 993
                strItemName = "Medical_Uid"
            Case 101
                strItemName = "Acceptance_Date"
            Case 102
                strItemName = "Acceptance_Time"
            Case 103
                strItemName = "Acceptance_Id"
            Case 105
                strItemName = "Medical_Information"
            Case 91
                strItemName = "Department_Code"
            Case 93
                strItemName = "Physician_Code"
            Case 1
                strItemName = "Patient_ID"
            Case 2
                strItemName = "WholeName"
            Case 3
                strItemName = "WholeName_inKana"
            Case 4
                strItemName = "BirthDate"
            Case 5
                strItemName = "Sex"
            Case 10
                strItemName = "Address_ZipCode"
            Case 11
                strItemName = "WholeAddress1"
            Case 12
                strItemName = "WholeAddress2"
            Case 13
                strItemName = "PhoneNumber1"
            Case 14
                strItemName = "PhoneNumber2"
            Case 191
                strItemName = "Base_StartDate"
            Case 192
                strItemName = "Base_EndDate"
            Case 193
                strItemName = "Contain_TestPatient_Flag"
            Case 51
                strItemName = "Insurance_Combination_Number"
            Case 52
                strItemName = "InsuranceProvider_Class"
            Case 53
                strItemName = "InsuranceProvider_Number"
            Case 54
                strItemName = "InsuranceProvider_WholeName"
            Case 55
                strItemName = "HealthInsuredPerson_Symbol"
            Case 56
                strItemName = "HealthInsuredPerson_Number"
            Case 65
                strItemName = "HealthInsuredPerson_Branch_Number"
            Case 57
                strItemName = "HealthInsuredPerson_Continuation"
            Case 58
                strItemName = "HealthInsuredPerson_Assistance"
            Case 59
                strItemName = "RelationToInsuredPerson"
            Case 60
                strItemName = "HealthInsuredPerson_WholeName"
            Case 61
                strItemName = "Certificate_StartDate"
            Case 62
                strItemName = "Certificate_ExpiredDate"
            Case 63
                strItemName = "InsuranceCombination_Rate_Outpatient"
            Case 64
                strItemName = "InsuranceCombination_Rate_Admission"
            Case 70
                strItemName = "PublicInsurance_Class"
            Case 71
                strItemName = "PublicInsurance_Name"
            Case 72
                strItemName = "PublicInsurer_Number"
            Case 73
                strItemName = "PublicInsuredPerson_Number"
            Case 74
                strItemName = "Certificate_IssuedDate"
            Case 75
                strItemName = "Rate_Outpatient"
            Case 76
                strItemName = "Rate_Admission"
            Case 201
                strItemName = "InOut"
            Case 202
                strItemName = "Perform_Date"
            Case 203
                strItemName = "Perform_Time"
            Case 204
                strItemName = "Medical_Uid"
            Case 231
                strItemName = "Disease_Code"
            Case 232
                strItemName = "Disease_InOut"
            Case 233
                strItemName = "Disease_Name"
            Case 234
                strItemName = "Disease_Category"
            Case 235
                strItemName = "Disease_SuspectedFlag"
            Case 236
                strItemName = "Disease_StartDate"
            Case 237
                strItemName = "Disease_EndDate"
            Case 238
                strItemName = "Disease_OutCome"
            Case 280
                strItemName = "Disease_Result"
            Case 281
                strItemName = "Disease_Result_Message"
            Case 286
                strItemName = "Disease_Warning"
            Case 287
                strItemName = "Disease_Warning_Message"
            Case 331
                strItemName = "Medical_Class"
            Case 332
                strItemName = "Medical_Class_Name"
            Case 333
                strItemName = "Medical_Class_Number"
            Case 341
                strItemName = "Medication_Code"
            Case 342
                strItemName = "Medication_Name"
            Case 343
                strItemName = "Medication_Number"
            Case 344
                strItemName = "Medication_Generic_Flg"
            Case 380
                strItemName = "Medical_Result"
            Case 381
                strItemName = "Medical_Result_Message"
            Case 386
                strItemName = "Medical_Warning"
            Case 387
                strItemName = "Medical_Warning_Message"
            Case 401
                strItemName = "Request_Number"
            Case 402
                strItemName = "Admission_Date"
            Case 403
                strItemName = "Ward_Number"
            Case 404
                strItemName = "Room_Number"
            Case 405
                strItemName = "Room_Charge"
            Case 408
                strItemName = "Doctor_Code_child"
            Case 407
                strItemName = "Hospital_Charge"
            Case 409
                strItemName = "Discharge_Date"
            Case 410
                strItemName = "Discharge_Reason"
            Case 412
                strItemName = "Update_Date"
            Case 413
                strItemName = "Patient_Status"
            Case 490
                strItemName = "Meal_Time"
            Case 491
                strItemName = "Meal_Type"
            Case 492
                strItemName = "Meal_Dates"
            Case 501
                strItemName = "Save_Request"
            Case 511
                strItemName = "ID"
            Case 512
                strItemName = "Evaluation"
            Case 513
                strItemName = "Evaluation_Daily"
            Case 517
                strItemName = "ID"
            Case 518
                strItemName = "Evaluation_Daily"
        End Select
        Return strItemName
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Private Function Get_ApiResultXml_ApiResult(xElement As XmlElement) As String
        On Error GoTo PROC_ERR
        Dim strItemName As String
        Dim strGetData As String
        Dim intLoop As Integer
        Dim strRetCode As String = ""
        Dim strMsgCode As String = ""
        Dim intXmlItemId As Integer = 0
        Dim intApiRespDataName As Integer = 0
        Dim xNode As XmlNodeList

        ' Reset here so a reply that lacks Api_Result carries no code or message over from an
        ' earlier reply.
        intOwaApiGetErrCode = 0
        strOwaApiGetErrMsg = ""
        ' Response ids 1-3 map to items 991-993: Api_Result, Api_Result_Message and Medical_Uid.
        ' GetElementsByTagName searches all descendants, so the first tag of that name anywhere
        ' inside the record is taken, nested ones included.
        For intLoop = 1 To 3
            ' The response id equals the loop counter, so slots 1, 2 and 3 receive the three
            ' header values in turn.
            Select Case intLoop
                Case 1
                    intApiRespDataName = 1
                Case 2
                    intApiRespDataName = 2
                Case 3
                    intApiRespDataName = 3
            End Select
            intXmlItemId = Get_ApiResponseDataIdToXmlItemId(intApiRespDataName)
            strItemName = Get_XmlItemIdToItemName(intXmlItemId)
            xNode = xElement.GetElementsByTagName(strItemName)
            If xNode.Count > 0 Then
                ' InnerText joins the text of any nested elements as well, not only direct text.
                strGetData = xNode.Item(0).InnerText
            Else
                strGetData = ""
            End If
            xNode = Nothing
            ' Values are stored under response ids 1-3, so dtResponseXml_ItemData(1) returns the
            ' Api_Result text as received.
            udtOrwebapiResponseXml.udtItemData(intApiRespDataName).strItemData = strGetData
            Select Case intLoop
                Case 1
                    strRetCode = strGetData
                Case 2
                    strMsgCode = strGetData
            End Select
        Next
        ' The error code and message are set only when Api_Result is numeric: "00" gives code 0.
        ' An absent or non-numeric result also leaves code 0 with an empty message; only the
        ' returned text keeps the difference. A value too large for Integer raises an error, and
        ' the handler then returns Nothing with code 0.
        If IsNumeric(strRetCode) Then
            intOwaApiGetErrCode = CInt(strRetCode)
            strOwaApiGetErrMsg = strMsgCode
        End If
        ' The text is returned as received, leading zeros included, e.g. "00".
        Return strRetCode
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　レスポンスデータID番号からXmlアイテムIDを取得する
    '*　引数　：　1 - Xmlレスポンスデータ項目ID番号
    '*　戻値　：　Xmlアイテム項目ID
    '**********************************************
    Private Function Get_ApiResponseDataIdToXmlItemId(intRespDataID As Integer) As Integer
        On Error GoTo PROC_ERR
        Dim intXmlItemId As Integer = 0

        ' For 101-177 the item id is the response id minus 100. For example, 153 gives 53, which
        ' Get_XmlItemIdToItemName turns into InsuranceProvider_Number, and 175 is the exception
        ' noted below. The listed ids 280-387, 401-405, 412, 413 and 490-492 map to themselves.
        ' Unlisted ids give 0, whose name is "".
        Select Case intRespDataID
            Case 1
                intXmlItemId = 991
            Case 2
                intXmlItemId = 992
            Case 3
                intXmlItemId = 993
            Case 101
                intXmlItemId = 1
            Case 102
                intXmlItemId = 2
            Case 103
                intXmlItemId = 3
            Case 104
                intXmlItemId = 4
            Case 105
                intXmlItemId = 5
            Case 110
                intXmlItemId = 10
            Case 111
                intXmlItemId = 11
            Case 112
                intXmlItemId = 12
            Case 113
                intXmlItemId = 13
            Case 114
                intXmlItemId = 14
            Case 151
                intXmlItemId = 51
            Case 152
                intXmlItemId = 52
            Case 153
                intXmlItemId = 53
            Case 154
                intXmlItemId = 54
            Case 155
                intXmlItemId = 55
            Case 156
                intXmlItemId = 56
            Case 165
                intXmlItemId = 65
            Case 157
                intXmlItemId = 57
            Case 158
                intXmlItemId = 58
            Case 159
                intXmlItemId = 59
            Case 160
                intXmlItemId = 60
            Case 161
                intXmlItemId = 61
            Case 162
                intXmlItemId = 62
            Case 163
                intXmlItemId = 63
            Case 164
                intXmlItemId = 64
            Case 170
                intXmlItemId = 70
            Case 171
                intXmlItemId = 71
            Case 172
                intXmlItemId = 72
            Case 173
                intXmlItemId = 73
            Case 174
                intXmlItemId = 74
            Case 175
                ' Public-insurance expiry shares item 62 with the health-insurance certificate
                ' expiry, so both read the tag Certificate_ExpiredDate.
                intXmlItemId = 62
            Case 176
                intXmlItemId = 75
            Case 177
                intXmlItemId = 76
            Case 280
                intXmlItemId = 280
            Case 281
                intXmlItemId = 281
            Case 286
                intXmlItemId = 286
            Case 287
                intXmlItemId = 287
            Case 380
                intXmlItemId = 380
            Case 381
                intXmlItemId = 381
            Case 386
                intXmlItemId = 386
            Case 387
                intXmlItemId = 387
            Case 401
                intXmlItemId = 401
            Case 402
                intXmlItemId = 402
            Case 403
                intXmlItemId = 403
            Case 404
                intXmlItemId = 404
            Case 405
                intXmlItemId = 405
            ' From 406 on the ids shift: 406 to 91, 407 to 408, 409 to 407, 410 to 409, 411 to
            ' 410. Id 408 has no entry and gives 0.
            Case 406
                intXmlItemId = 91
            Case 407
                intXmlItemId = 408
            Case 409
                intXmlItemId = 407
            Case 410
                intXmlItemId = 409
            Case 411
                intXmlItemId = 410
            Case 412
                intXmlItemId = 412
            Case 413
                intXmlItemId = 413
            Case 490
                intXmlItemId = 490
            Case 491
                intXmlItemId = 491
            Case 492
                intXmlItemId = 492
        End Select
        Return intXmlItemId
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　XMLファイルからGet処理を実行する
    '*　引数　：　1 - API要求タイプコード　2 - APIのレスポンステキストデータ
    '*　戻値　：　
    '**********************************************
    Public Function LoadXmlFile_ApiGetData(intPmReqType As Integer, strApiXmlText As String) As String
        ' Parses one reply and fills the response fields. It returns the Api_Result text of the
        ' last matching record, or "" when no record with the expected name is found. It returns
        ' Nothing when the text cannot be parsed.
        On Error GoTo PROC_ERR
        ' A new XmlDocument is created on each call, so nothing of the previous reply's tree is
        ' kept.
        Dim xDoc As New XmlDocument
        Dim xRoot As XmlElement
        Dim xNode As XmlNodeList
        Dim strRootName As String = ""
        Dim strRecResult As String = ""

        '前処理
        Clear_ResponseXmlData()
        ' Code and message are cleared before parsing, so a reply that cannot be parsed or has no
        ' matching record reports code 0 and an empty message.
        intOwaApiGetErrCode = 0
        strOwaApiGetErrMsg = ""
        ' With no resolver, DTDs and external entities in the reply are not fetched.
        xDoc.XmlResolver = Nothing
        ' LoadXml raises on malformed text. The handler then returns Nothing, with the response
        ' fields already cleared by the steps above.
        xDoc.LoadXml(strApiXmlText)
        xRoot = xDoc.DocumentElement
        If IsNothing(xRoot) Then
            Return strRecResult
        End If
        ' Types 101 and 102 both look for "acceptres". Type 1 looks for "patientinfores", 105 for
        ' "patientlst1res" and 106 for "patientlst2res".
        strRootName = Get_ResponseXml_RequestTypeToRootRecordName(intPmReqType)
        ' GetElementsByTagName searches below the document element, never the element itself. The
        ' record must therefore be a child, as in <xmlio2><acceptres>. A reply whose root is the
        ' record itself gives "". An unknown request type has no record name and also gives "".
        xNode = xRoot.GetElementsByTagName(strRootName)
        ' No record of that name anywhere below the root leaves every response field empty and
        ' returns "".
        If xNode.Count = 0 Then
            Return strRecResult
        End If

        ' With several matching records, each one overwrites the same fields, so the last one
        ' wins.
        For Each patinfo As XmlElement In xNode
            ' Each matching record has its header read first, then its type-specific content, so
            ' the header and body of one record belong together.
            strRecResult = Get_ApiResultXml_ApiResult(patinfo)         'レスポンス共通データ　読込（レコードHeader）

            ' Type 102 reads only the header fields. Types 105 and 106 fill the list rows that
            ' dtResponseData_PatientIdLists reads.
            Select Case intPmReqType
                ' Type 101 replies are read like type 1 patient replies. An accept reply's
                ' Patient_Information therefore also fills patient, address and insurance fields.
                Case 1, 101
                    '患者情報　XMLファイルから読込
                    Get_ApiResultXml_PatientInfo(patinfo)
                Case 105
                    '更新があった患者一覧　XMLファイルから読込
                    Get_ApiResultXml_UpdatePatientList(patinfo)
                Case 106
                    '複数の患者情報　XMLファイルから読込
                    Get_ApiResultXml_PatientIdList(patinfo)
            End Select
        Next

        Return strRecResult
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　XMLファイルから患者共通情報を読込み設定する
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Private Function Get_ApiResultXml_PatientInfo(xPaInfo As XmlElement) As Boolean
        On Error GoTo PROC_ERR
        Dim xNode As XmlNodeList
        Dim strItemName As String = ""
        Dim strGetData As String = ""
        Dim intLoop As Integer = 0
        Dim intApiRespDataName As Integer = 0
        Dim intXmlItemId As Integer = 0

        ' The search covers all descendants of the record, so a Patient_Information element at any
        ' depth is read.
        xNode = xPaInfo.GetElementsByTagName("Patient_Information")
        If xNode.Count = 0 Then
            Return False
        End If
        ' With several Patient_Information elements, the last one read wins for every field,
        ' including insurance, which is rebuilt on each call.
        For Each patinfo As XmlElement In xNode
            ' Response ids 101-105 map to items 1-5: Patient_ID, WholeName, WholeName_inKana,
            ' BirthDate and Sex. Values go into response slots 101-105.
            For intLoop = 1 To 5
                Select Case intLoop
                    Case 1
                        intApiRespDataName = 101
                    Case 2
                        intApiRespDataName = 102
                    Case 3
                        intApiRespDataName = 103
                    Case 4
                        intApiRespDataName = 104
                    Case 5
                        intApiRespDataName = 105
                End Select
                intXmlItemId = Get_ApiResponseDataIdToXmlItemId(intApiRespDataName)
                strItemName = Get_XmlItemIdToItemName(intXmlItemId)
                ' Takes the first element of that name anywhere below Patient_Information, in
                ' document order, nested ones included.
                Dim selNode As XmlNodeList = patinfo.GetElementsByTagName(strItemName)
                If selNode.Count > 0 Then
                    strGetData = selNode.Item(0).InnerText
                Else
                    strGetData = ""
                End If
                selNode = Nothing
                udtOrwebapiResponseXml.udtItemData(intApiRespDataName).strItemData = strGetData

            Next
            '住所情報　XMLファイルから読込
            Get_ApiResultXml_PatientInfo_HomeAddress(patinfo)
            '保険情報　XMLファイルから読込
            Get_ApiResultXml_PatientInfo_HealthInsuranceInfo(patinfo)
        Next

        ' Returns True once Patient_Information was present. An error inside a helper only makes
        ' that helper return False, and reading carries on with the next part.
        Return True
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　XMLファイルから患者住所情報を読込み設定する
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Private Function Get_ApiResultXml_PatientInfo_HomeAddress(xPaAddress As XmlElement) As Boolean
        On Error GoTo PROC_ERR
        Dim xNode As XmlNodeList
        Dim strItemName As String = ""
        Dim strGetData As String = ""
        Dim intLoop As Integer = 0
        Dim intApiRespDataName As Integer = 0
        Dim intXmlItemId As Integer = 0

        ' As with the patient fields, several Home_Address_Information elements each overwrite
        ' response ids 110-114, so the last one wins.
        xNode = xPaAddress.GetElementsByTagName("Home_Address_Information")
        If xNode.Count = 0 Then
            Return False
        End If
        For Each patinfo As XmlElement In xNode
            ' Response ids 110-114 map to items 10-14, Address_ZipCode to PhoneNumber2.
            For intLoop = 1 To 5
                Select Case intLoop
                    Case 1
                        intApiRespDataName = 110
                    Case 2
                        intApiRespDataName = 111
                    Case 3
                        intApiRespDataName = 112
                    Case 4
                        intApiRespDataName = 113
                    Case 5
                        intApiRespDataName = 114
                End Select
                intXmlItemId = Get_ApiResponseDataIdToXmlItemId(intApiRespDataName)
                strItemName = Get_XmlItemIdToItemName(intXmlItemId)
                Dim selNode As XmlNodeList = patinfo.GetElementsByTagName(strItemName)
                If selNode.Count > 0 Then
                    strGetData = selNode.Item(0).InnerText
                Else
                    strGetData = ""
                End If
                selNode = Nothing
                Select Case intApiRespDataName
                    ' Only WholeAddress1 and WholeAddress2 have "?" turned into the full-width
                    ' "－". Zip code and phone numbers keep "?" as received.
                    Case 111, 112
                        ' The check only skips the replacement calls when no "?" is present.
                        ' CompareMethod.Text makes no difference for "?".
                        If InStr(1, strGetData, "?", CompareMethod.Text) > 0 Then
                            '読込データに"?"が含まれる場合、全角のーに変換する
                            strGetData = clsFuncChar.Change_CharToChar(strGetData, "?", "－")
                            strGetData = clsFuncChar.Change_CharToChar(strGetData, "?", "－")
                            strGetData = clsFuncChar.Change_CharToChar(strGetData, "?", "－")
                            strGetData = clsFuncChar.Change_CharToChar(strGetData, "?", "－")
                        End If

                End Select
                ' Stored under the response id: zip code at 110, the two whole-address lines at
                ' 111 and 112, phone numbers at 113 and 114.
                udtOrwebapiResponseXml.udtItemData(intApiRespDataName).strItemData = strGetData

            Next
        Next

        Return True
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　XMLファイルから保険情報を読込み設定する
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Private Function Get_ApiResultXml_PatientInfo_HealthInsuranceInfo(xPaHealthInfo As XmlElement) As Boolean
        On Error GoTo PROC_ERR
        Dim xNodeA As XmlNodeList
        Dim xNodeB As XmlNodeList
        Dim strItemName As String = ""
        Dim strGetData As String = ""
        Dim intLoop As Integer = 0
        Dim intApiRespDataName As Integer = 0
        Dim intXmlItemId As Integer = 0
        Dim intHealthInfoCount As Integer = 0
        Dim strKouhiFutanSeizenKbn As String = ""
        ' These are local to this call, so a "980" slot found under one Patient_Information never
        ' affects the reading of another.
        Dim bolSeihoOkikaeMSDrCode As Boolean = False
        Dim intSeihoOkikaeMSDrCodeHknNo As Integer = 0

        ' Slots 0-20 are recreated, and slots 1-20 get fresh item arrays, so nothing from an
        ' earlier reply or an earlier Patient_Information remains. Slot 0 is never filled.
        ReDim udtOrwebapiResponseXml.udtHokenInfoData(cnORWEBAPI_HEALTH_INSURANCE_INFO_MAX_COUNT)
        For intLoop = 1 To cnORWEBAPI_HEALTH_INSURANCE_INFO_MAX_COUNT
            ReDim udtOrwebapiResponseXml.udtHokenInfoData(intLoop).udtItemData(cnORWEBAPI_XML_MAX_ITEM_COUNT)
        Next
        ' Again a descendant search, so HealthInsurance_Information elements at any depth below
        ' Patient_Information are read.
        xNodeA = xPaHealthInfo.GetElementsByTagName("HealthInsurance_Information")
        If xNodeA.Count = 0 Then
            Return False
        End If
        ' Fifteen fields, response ids 151-165. This count must match the Select below, or the
        ' later fields are never read.
        intHealthInfoCount = 15         '健康保険情報の支払い項目数
        intLoop = 1
        ' Slots are numbered 1, 2, 3... in document order across all
        ' HealthInsurance_Information_child elements. The slot number is not
        ' Insurance_Combination_Number. A 21st child indexes past slot 20 and raises an error. The
        ' handler then returns False, and slots 1-20 keep what was already read.
        For Each patinfo As XmlElement In xNodeA
            xNodeB = patinfo.GetElementsByTagName("HealthInsurance_Information_child")
            If xNodeB.Count = 0 Then
                ' The first HealthInsurance_Information with no insurance child ends the loop, and
                ' any later ones are not read.
                Exit For

            Else
                ' The "012" bookkeeping is reset for each HealthInsurance_Information element, but
                ' the slot counter intLoop is not. Slot numbers therefore keep counting across
                ' elements.
                bolOwaGetKohInfSeihoSetFlag = False
                intOwaGetKohInfSeihoSetHknNo = 0
                intOwaGetKohInfSeihoSetKohNo = 0
                intOwaExHknCombiNoOkikaeHknNo = 0
                For Each patInsuranceInfo As XmlElement In xNodeB
                    ReDim udtOrwebapiResponseXml.udtHokenInfoData(intLoop).udtItemData(cnORWEBAPI_XML_MAX_ITEM_COUNT)
                    ' Cleared for each child so the previous child's provider class cannot mark
                    ' this slot as "980".
                    strKouhiFutanSeizenKbn = ""
                    ' intLoop2 is declared by the For statement itself and lives only for this
                    ' loop.
                    For intLoop2 = 1 To intHealthInfoCount
                        Select Case intLoop2
                            Case 1
                                intApiRespDataName = 151
                            Case 2
                                intApiRespDataName = 152
                            Case 3
                                intApiRespDataName = 153
                            Case 4
                                intApiRespDataName = 154
                            Case 5
                                intApiRespDataName = 155
                            Case 6
                                intApiRespDataName = 156
                            Case 7
                                intApiRespDataName = 157
                            Case 8
                                intApiRespDataName = 158
                            Case 9
                                intApiRespDataName = 159
                            Case 10
                                intApiRespDataName = 160
                            Case 11
                                intApiRespDataName = 161
                            Case 12
                                intApiRespDataName = 162
                            Case 13
                                intApiRespDataName = 163
                            Case 14
                                intApiRespDataName = 164
                            Case 15
                                intApiRespDataName = 165
                        End Select
                        ' For example, 151 gives item 51 and the tag Insurance_Combination_Number,
                        ' and 165 gives 65 and the tag HealthInsuredPerson_Branch_Number.
                        intXmlItemId = Get_ApiResponseDataIdToXmlItemId(intApiRespDataName)
                        strItemName = Get_XmlItemIdToItemName(intXmlItemId)
                        ' The first element of that name anywhere below this insurance child is
                        ' used, so a tag of the same name nested inside its public-insurance
                        ' children could be picked up if the direct one is absent.
                        Dim selNode As XmlNodeList = patInsuranceInfo.GetElementsByTagName(strItemName)
                        If selNode.Count > 0 Then
                            strGetData = selNode.Item(0).InnerText
                        Else
                            strGetData = ""
                        End If
                        selNode = Nothing
                        ' Values are stored under the response id (151-165), not the item id, so
                        ' readers index a slot with 151-165.
                        udtOrwebapiResponseXml.udtHokenInfoData(intLoop).udtItemData(intApiRespDataName).strItemData = strGetData
                        ' Response id 152 is InsuranceProvider_Class (item 52).
                        If intApiRespDataName = 152 Then
                            '負担区分を退避
                            strKouhiFutanSeizenKbn = strGetData
                        End If
                    Next
                    '公費情報の読込
                    Get_ApiResultXml_PatientInfo_PublicInsuranceInfo(intLoop, patInsuranceInfo)
                    ' This check runs after the public-insurance read for the same slot. The "012"
                    ' fields already reflect this child when the copy condition below is tested,
                    ' so one child can be both the "980" slot and the source.
                    If strKouhiFutanSeizenKbn <> "" Then
                        '健康保険
                        If strKouhiFutanSeizenKbn = "980" Then
                            '診療報酬請求者の診療科コードがロードされた場合
                            bolSeihoOkikaeMSDrCode = True
                            ' Overwritten by each later "980" slot, so the most recent one is the
                            ' copy target.
                            intSeihoOkikaeMSDrCodeHknNo = intLoop
                        End If
                    End If
                    ' Once any slot has provider class "980", bolSeihoOkikaeMSDrCode stays set for
                    ' the rest of this call. The copy is then tried after every following child
                    ' until a "012" entry has been seen. The most recent "980" slot is always the
                    ' target.
                    If bolSeihoOkikaeMSDrCode = True And intSeihoOkikaeMSDrCodeHknNo > 0 Then
                        If bolOwaGetKohInfSeihoSetFlag = True And intOwaGetKohInfSeihoSetHknNo > 0 And intOwaGetKohInfSeihoSetKohNo > 0 Then
                            ' Example: slot 1 has provider class "980", and slot 2 holds public
                            ' entry 1 with class "012". After slot 1 the "012" flag is still
                            ' False, so nothing is copied. After slot 2 the flag points at slot 2,
                            ' entry 1, and that entry becomes entry 1 of slot 1.
                            With udtOrwebapiResponseXml
                                ' Copying the structure copies the reference to its item array, so
                                ' both entries share the same values. Entry 1 of the slot whose
                                ' provider class was "980" is replaced by the public-insurance
                                ' entry whose class was "012". That entry may come from a slot
                                ' read earlier, from the same slot, or from one read later. The
                                ' only condition is that the "012" flag was set after its last
                                ' reset at the start of the current HealthInsurance_Information
                                ' element.
                                .udtHokenInfoData(intSeihoOkikaeMSDrCodeHknNo).udtKouhiInfoData(1) = .udtHokenInfoData(intOwaGetKohInfSeihoSetHknNo).udtKouhiInfoData(intOwaGetKohInfSeihoSetKohNo)
                            End With
                            ' Clearing the flag means each "012" entry is copied at most once. A
                            ' later "012" entry sets the flag again and triggers a new copy.
                            bolOwaGetKohInfSeihoSetFlag = False
                            ' Records which slot received the copy.
                            intOwaExHknCombiNoOkikaeHknNo = intSeihoOkikaeMSDrCodeHknNo
                        End If
                    End If
                    ' Advances once per child whether or not any field was found, so slot numbers
                    ' stay aligned with document order.
                    intLoop = intLoop + 1
                Next
            End If
        Next

        Return True
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　XMLファイルから公費情報を読込み設定する
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Private Function Get_ApiResultXml_PatientInfo_PublicInsuranceInfo(intHknCombiNo As Integer, xPubInsuInfo As XmlElement) As Boolean
        On Error GoTo PROC_ERR
        Dim xNodeA As XmlNodeList
        Dim xNodeB As XmlNodeList
        Dim strItemName As String = ""
        Dim strGetData As String = ""
        Dim intLoop As Integer = 0
        Dim intApiRespDataName As Integer = 0
        Dim intXmlItemId As Integer = 0
        Dim intPubInsuInfoCount As Integer = 0
        ' The slot's entries 0-3 are recreated on every call. Entry 0 stays without an item array,
        ' and entries are filled from 1.
        With udtOrwebapiResponseXml.udtHokenInfoData(intHknCombiNo)
            ReDim .udtKouhiInfoData(cnORWEBAPI_PUBLIC_INSURANCE_INFO_MAX_COUNT)
            For intLoop = 1 To cnORWEBAPI_PUBLIC_INSURANCE_INFO_MAX_COUNT
                ReDim .udtKouhiInfoData(intLoop).udtItemData(cnORWEBAPI_XML_MAX_ITEM_COUNT)
            Next
        End With
        ' A descendant search, so PublicInsurance_Information elements at any depth under this
        ' insurance child are read.
        xNodeA = xPubInsuInfo.GetElementsByTagName("PublicInsurance_Information")
        If xNodeA.Count = 0 Then
            Return False
        End If
        ' Eight fields, response ids 170-177, stored under those ids in each entry.
        intPubInsuInfoCount = 8        '公費情報の支払い項目数
        intLoop = 1
        ' Entries are numbered 1-3 in document order across all PublicInsurance_Information_child
        ' elements of this insurance child. A fourth child indexes past entry 3 and raises an
        ' error, so this function returns False with the earlier entries kept. The caller's loop
        ' carries on with the next insurance child.
        For Each patinfo As XmlElement In xNodeA
            xNodeB = patinfo.GetElementsByTagName("PublicInsurance_Information_child")
            If xNodeB.Count = 0 Then
                ' The first PublicInsurance_Information without children ends reading for this
                ' slot.
                Exit For

            Else
                ' Recreates only the entry about to be filled, once per
                ' PublicInsurance_Information element. The entries for later children were already
                ' created at the top of the function.
                ReDim udtOrwebapiResponseXml.udtHokenInfoData(intHknCombiNo).udtKouhiInfoData(intLoop).udtItemData(cnORWEBAPI_XML_MAX_ITEM_COUNT)
                For Each patInsuranceInfo As XmlElement In xNodeB
                    For intLoop2 = 1 To intPubInsuInfoCount
                        Select Case intLoop2
                            Case 1
                                intApiRespDataName = 170
                            Case 2
                                intApiRespDataName = 171
                            Case 3
                                intApiRespDataName = 172
                            Case 4
                                intApiRespDataName = 173
                            Case 5
                                intApiRespDataName = 174
                            Case 6
                                intApiRespDataName = 175
                            Case 7
                                intApiRespDataName = 176
                            Case 8
                                intApiRespDataName = 177
                        End Select
                        intXmlItemId = Get_ApiResponseDataIdToXmlItemId(intApiRespDataName)
                        strItemName = Get_XmlItemIdToItemName(intXmlItemId)
                        Dim selNode As XmlNodeList = patInsuranceInfo.GetElementsByTagName(strItemName)
                        If selNode.Count > 0 Then
                            strGetData = selNode.Item(0).InnerText
                        Else
                            strGetData = ""
                        End If
                        selNode = Nothing
                        ' Stored under the response id: class at 170, name at 171, expiry at 175
                        ' (read from the tag Certificate_ExpiredDate), rates at 176 and 177.
                        udtOrwebapiResponseXml.udtHokenInfoData(intHknCombiNo).udtKouhiInfoData(intLoop).udtItemData(intApiRespDataName).strItemData = strGetData
                        ' The comparison is on exact text, so "12" or "012" with surrounding
                        ' spaces does not set the flag.
                        If intApiRespDataName = 170 Then
                            ' A public class of "012" records this slot and entry in the class
                            ' fields. The health-insurance loop later copies that entry into the
                            ' slot whose provider class was "980".
                            If strGetData = "012" Then
                                '請求者単位情報の診療科コードの読込処理（オルカバージョンアップで要否は変わります）
                                bolOwaGetKohInfSeihoSetFlag = True
                                intOwaGetKohInfSeihoSetHknNo = intHknCombiNo
                                intOwaGetKohInfSeihoSetKohNo = intLoop
                                intOwaExHknCombiNoOkikaeHknNo = intHknCombiNo
                            End If
                        End If
                    Next
                    ' The entry counter moves once per child and keeps counting across the
                    ' PublicInsurance_Information elements of this insurance child.
                    intLoop = intLoop + 1
                Next
            End If
        Next

        Return True
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Public Function Create_PostRequestXml(intReqType As Integer) As String
        On Error GoTo PROC_ERR
        Dim strXmlRecData As String = ""
        Dim strXmlRecData2 As String = ""
        Dim intSetRecNo As Integer = 0
        Dim intSetRecTagType As Integer = 0
        Dim strZokuseiName As String = ""
        Dim intLoadItemId As Integer = 0
        Dim strWriteItemName As String = ""
        Dim intSetDataNo As Integer = 0
        Dim strWriteData As String = ""
        Dim intXmlItemId As Integer = 0
        Dim intTabCount As Integer = 0

        Dim strAttributeBegine As String = ""
        Dim strAttributeEnd As String = ""
        Dim strIndentA As String = ""
        Dim strIndentB As String = ""
        Dim intChildListNo As Integer = 0
        Dim intPatientIdListNo As Integer = 0

        '前処理
        ReDim udtOrwebapiPostXmlData(cnORWEBAPI_XML_MAX_RECORD_COUNT)
        ' Record 0 only names the root. <data> and </data> are written directly, and the loop
        ' starts at record 1.
        With udtOrwebapiPostXmlData(0)
            ' Record 0 keeps key "00" and an empty item list, and it is never rendered through the
            ' loop below.
            .strRecordKeyNo = "00"
            .strRecordName = "data"
            ReDim .udtItemData(cnORWEBAPI_MAX_ITEM_DATA_COUNT)
        End With
        ' Records 1..n are filled in output order; the loop below ends at the first record without
        ' a name.
        InitSet_PostXmlRecord(intReqType)
        ' No XML declaration is written and no line breaks are added. The indentation tabs
        ' therefore sit between tags on a single line.
        strXmlRecData &= "<data>"
        ' At most 999 records fit, and the layouts built here reach 104 at most.
        For intSetRecNo = 1 To cnORWEBAPI_XML_MAX_RECORD_COUNT
            With udtOrwebapiPostXmlData(intSetRecNo)
                ' InitSet_PostXmlRecord copies records without gaps, so an empty name marks the
                ' end of the layout. An unknown request type leaves record 1 empty, and the result
                ' is "<data></data>".
                If .strRecordName = "" Then
                    Exit For

                Else
                    Dim strPostRecordKeyNo As String = .strRecordKeyNo
                    strZokuseiName = .strRecordName
                    intSetRecTagType = .intTagType
                    intSetDataNo = .intSetDataNo
                    ' Each level of the key adds three characters ("-nn"), so the length gives the
                    ' depth: "01" is 1 tab, "01-02" 2 tabs, "01-02-01" 3 tabs. A length not listed
                    ' keeps the previous depth.
                    Select Case Len(strPostRecordKeyNo)
                        Case 2
                            intTabCount = 1
                        Case 5
                            intTabCount = 2
                        Case 8
                            intTabCount = 3
                        Case 11
                            intTabCount = 4
                        Case 14
                            intTabCount = 5
                        Case 17
                            intTabCount = 6
                        Case 20
                            intTabCount = 7
                    End Select
                    ' For example, key "01-08" has length 5, so the opening tag gets 2 tabs and
                    ' its items get 3.
                    strIndentA = New String(vbTab, intTabCount)
                    strIndentB = New String(vbTab, intTabCount + 1)
                    ' Only the two public-insurance record names are checked here. Both are left
                    ' out when none of public-insurance entries 1-3 has a class above 0.
                    If strZokuseiName <> "PublicInsurance_Information" AndAlso strZokuseiName <> "PublicInsurance_Information_child" Then
                    ElseIf Check_PostData_PublicInsuranceInfoSetStauts() = False Then
                        '公費情報セットなしの場合、公費情報フィールドはセットない
                        Continue For
                    End If
                    ' Selects on the same tag type that was copied into intSetRecTagType above.
                    Select Case .intTagType
                        Case enORWEBAPI_POST_RECORD_TAG_TYPE.rcttOPEN, enORWEBAPI_POST_RECORD_TAG_TYPE.rcttOPEN_CLOSE
                            Select Case strZokuseiName
                                ' Array records get only their opening tag here; their children
                                ' come from their own records. Doctor_Code is opened as an array
                                ' but its items are still written, because the attribute is
                                ' switched to record right after the tag.
                                Case "PublicInsurance_Information", "Disease_Information", "Medical_Information", _
                                     "Medication_info", "Doctor_Code", "Meal_Information", "Medical_Condition", _
                                     "ADL_Score", "Patient_ID_Information"
                                    strAttributeBegine = "array"
                                Case Else
                                    strAttributeBegine = "record"
                            End Select
                            ' For example, record acceptreq at key "01" writes one tab followed by
                            ' <acceptreq type="record">.
                            strXmlRecData &= strIndentA & "<" & strZokuseiName & " type=""" & strAttributeBegine & """>"
                            If strZokuseiName = "Doctor_Code" Then
                                strAttributeBegine = "record"
                            End If
                            ' Cleared for each record so an array record stores an empty rendering
                            ' rather than the previous record's items.
                            strXmlRecData2 = ""
                            If strAttributeBegine = "record" Then
                                ' Set_PostXmlRecordItemName wrote the names from 1 without gaps,
                                ' so the first empty name ends the item list.
                                For intLoadItemId = 1 To cnORWEBAPI_XML_MAX_ITEM_COUNT
                                    With udtOrwebapiPostXmlData(intSetRecNo).udtItemData(intLoadItemId)
                                        If .strItemName = "" Then
                                            Exit For

                                        Else
                                            strWriteItemName = .strItemName
                                            If intLoadItemId = 1 Then
                                                If strZokuseiName <> "Medical_Information_child" Then
                                                    If strZokuseiName = "Medication_info_child" Then
                                                        intChildListNo += 1
                                                    End If
                                                Else
                                                    intChildListNo = -1
                                                End If
                                            End If
                                        End If
                                    End With
                                    ' An item name with no id writes an empty value instead of
                                    ' stopping the request.
                                    intXmlItemId = Get_XmlItemNameToItemId(strWriteItemName)
                                    If intXmlItemId = 0 Then
                                        strWriteData = ""
                                    Else
                                        ' For example, Patient_ID maps to item 1, so the value set
                                        ' with dtXmlItemData(1) is written. The name-to-id lookup
                                        ' scans the name table once per item.
                                        strWriteData = udtOrwebapiXmlItemData(intXmlItemId).strItemData
                                    End If
                                    ' Child records take their values from the per-entry arrays
                                    ' instead: intSetDataNo selects the public-insurance or
                                    ' disease entry. Patient ID children use a running counter
                                    ' from 0, so the nth child written gets list entry n whatever
                                    ' its intSetDataNo.
                                    Select Case strZokuseiName
                                        Case "PublicInsurance_Information_child"
                                            ' These entry arrays are indexed by item id. For
                                            ' example, PublicInsurance_Class reads item 70 of
                                            ' entry intSetDataNo, and Disease_Code reads item 231
                                            ' of the disease entry.
                                            strWriteData = udtOrwebapiXmlKouhiInfo(intSetDataNo).udtItemData(intXmlItemId).strItemData
                                        Case "Disease_Information_child"
                                            strWriteData = udtOrwebapiXmlByomeiData(intSetDataNo).udtItemData(intXmlItemId).strItemData
                                        Case "Patient_ID_Information_child"
                                            strWriteData = udtOrwebapiXmlPatientIdLists(intPatientIdListNo).strItemData
                                            intPatientIdListNo = intPatientIdListNo + 1
                                    End Select
                                    strAttributeBegine = "<" & strWriteItemName & " type=""string"">"
                                    strAttributeEnd = "</" & strWriteItemName & ">"
                                    ' SecurityElement.Escape turns <, >, &, " and ' into entities.
                                    ' An unset value is Nothing, which Escape returns unchanged
                                    ' and the concatenation writes as an empty element.
                                    strXmlRecData2 &= strIndentB & strAttributeBegine & System.Security.SecurityElement.Escape(strWriteData) & strAttributeEnd

                                Next
                            End If
                            ' The rendered items are kept on the record as well as appended to the
                            ' output.
                            udtOrwebapiPostXmlData(intSetRecNo).strRecordData = strXmlRecData2
                            strXmlRecData &= strXmlRecData2
                            ' rcttOPEN_CLOSE closes the element right after its items. rcttOPEN
                            ' leaves the element open for a later rcttCLOSE record.
                            If intSetRecTagType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttOPEN_CLOSE Then
                                ' The closing tag comes straight after the last item, without
                                ' indentation.
                                strXmlRecData &= "</" & strZokuseiName & ">"
                            End If

                        Case enORWEBAPI_POST_RECORD_TAG_TYPE.rcttCLOSE
                            ' Closing tags are written without indentation.
                            strXmlRecData &= "</" & strZokuseiName & ">"

                    End Select
                End If
            End With
        Next
        ' Example for type 105 with items 191-193 set: <data>, a tab, <patientlst1req
        ' type="record">, three string items with two tabs each, </patientlst1req>, then </data>.
        strXmlRecData &= "</data>"
        Return strXmlRecData
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　
    '*　引数　：　1 - 当処理でセットするレコード数（ＸＭＬファイル出力時の取得数）
    '*　戻値　：　
    '**********************************************
    Private Function InitSet_PostXmlRecord(intReqType As Integer) As Integer
        On Error GoTo PROC_ERR
        Dim intNtCount As Integer = 0
        Dim strKeyNo As String = ""
        Dim strRecName As String = ""
        Dim intRecType As Integer = 0
        Dim intSetDataNo As Integer = 0
        ' Next write position in udtOrwebapiPostXmlData. It starts at 1 because record 0 is the
        ' root.
        Dim intSetRecordPnt As Integer = 1
        Dim intSetDataNoPnt As Integer = 0
        Dim intPt As Integer = 0
        Dim intPatientIdListCount As Integer = 0

        ' Clearing the staging list means records left from a longer earlier layout cannot extend
        ' this one.
        ReDim udtOrwebapiSetRecordData(cnORWEBAPI_XML_MAX_RECORD_COUNT)
        ' Unlisted request types stage nothing, so the copy pass below writes no record.
        Select Case intReqType
            ' Register and cancel use the same layout, so only the item values can tell them
            ' apart.
            Case 101, 102
                '処理区分対応
                '　１：登録
                '　２：取消
                intSetDataNoPnt = 1
                ' For 101 and 102, intPt is also the staging index. The four records are written
                ' directly, without the shared With block used by the other types.
                For intPt = 1 To 4
                    ' The layout is acceptreq open, HealthInsurance_Information open and close,
                    ' then acceptreq close. intSetDataNo stays 0.
                    With udtOrwebapiSetRecordData(intPt)
                        Select Case intPt
                            Case 1
                                .strSetRecordKeyNo = "01"
                                .strSetRecordName = "acceptreq"
                                .intRecordTagType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttOPEN
                            Case 2
                                ' Key "01-08" has length 5, which gives the section two tabs of
                                ' indentation.
                                .strSetRecordKeyNo = "01-08"
                                .strSetRecordName = "HealthInsurance_Information"
                                .intRecordTagType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttOPEN
                            Case 3
                                .strSetRecordKeyNo = "01-08"
                                .strSetRecordName = "HealthInsurance_Information"
                                .intRecordTagType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttCLOSE
                            Case 4
                                .strSetRecordKeyNo = "01"
                                .strSetRecordName = "acceptreq"
                                .intRecordTagType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttCLOSE
                        End Select
                    End With
                Next

            ' The type 105 layout is just an open and a close of patientlst1req. Its three items,
            ' the base dates and the test-patient flag, come from Set_PostXmlRecordItemName.
            Case 105
                '患者一覧取得
                intSetDataNoPnt = 1
                For intPt = 1 To 2
                    intSetDataNo = 0
                    Select Case intPt
                        Case 1
                            strKeyNo = "01"
                            strRecName = "patientlst1req"
                            intRecType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttOPEN
                        Case 2
                            strKeyNo = "01"
                            strRecName = "patientlst1req"
                            intRecType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttCLOSE
                    End Select
                    With udtOrwebapiSetRecordData(intSetDataNoPnt)
                        .strSetRecordKeyNo = strKeyNo
                        .strSetRecordName = strRecName
                        .intRecordTagType = intRecType
                        .intSetDataNo = intSetDataNo
                    End With
                    intSetDataNoPnt += 1
                Next
            ' The type 106 layout opens patientlst2req and Patient_ID_Information, adds one child
            ' per ID, then closes both in reverse order.
            Case 106
                '複数の患者取得
                intSetDataNoPnt = 1
                For intPt = 1 To 2
                    intSetDataNo = 0
                    Select Case intPt
                        Case 1
                            strKeyNo = "01"
                            ' patientlst2req has no item names in Set_PostXmlRecordItemName, so it
                            ' renders as a bare opening tag.
                            strRecName = "patientlst2req"
                            intRecType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttOPEN
                        Case 2
                            strKeyNo = "01-02"
                            strRecName = "Patient_ID_Information"
                            ' Patient_ID_Information is an array record. Only its opening tag is
                            ' rendered, and its matching close is staged after the children.
                            intRecType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttOPEN
                    End Select
                    With udtOrwebapiSetRecordData(intSetDataNoPnt)
                        .strSetRecordKeyNo = strKeyNo
                        .strSetRecordName = strRecName
                        .intRecordTagType = intRecType
                        .intSetDataNo = intSetDataNo
                    End With
                    intSetDataNoPnt += 1
                Next
                ' One child is written per patient ID, from entry 0 up to the first empty entry,
                ' so IDs must be stored without gaps. Example: entries 0 and 1 set and entry 2
                ' empty give records 1-6: patientlst2req open, Patient_ID_Information open, two
                ' children, then both closes. At most 100 IDs fit (entries 0-99), which makes 104
                ' records.
                For intPatientIdListCount = 0 To cnORWEBAPI_PATIENT_ID_LIST_DATA_MAX_COUNT
                    ' A fresh entry holds Nothing, which compares equal to "" here, so an unset
                    ' entry ends the list. If Clear_XmlItemData was never called, this line raises
                    ' an error before any record is copied, and the request becomes just
                    ' <data></data>.
                    If udtOrwebapiXmlPatientIdLists(intPatientIdListCount).strItemData = "" Then
                        Exit For
                    Else
                        ' The entry index is recorded, but Create_PostRequestXml takes patient IDs
                        ' from its own running counter. Both follow the same order.
                        intSetDataNo = intPatientIdListCount
                        For intPt = 1 To 1
                            If intPt = 1 Then
                                strKeyNo = "01-02-01"
                                strRecName = "Patient_ID_Information_child"
                                intRecType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttOPEN_CLOSE
                            End If
                            With udtOrwebapiSetRecordData(intSetDataNoPnt)
                                .strSetRecordKeyNo = strKeyNo
                                .strSetRecordName = strRecName
                                .intRecordTagType = intRecType
                                .intSetDataNo = intSetDataNo
                            End With
                            intSetDataNoPnt += 1
                        Next
                    End If
                Next
                For intPt = 1 To 2
                    intSetDataNo = 0
                    Select Case intPt
                        Case 1
                            strKeyNo = "01-02"
                            strRecName = "Patient_ID_Information"
                            intRecType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttCLOSE
                        Case 2
                            strKeyNo = "01"
                            strRecName = "patientlst2req"
                            intRecType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttCLOSE
                    End Select
                    With udtOrwebapiSetRecordData(intSetDataNoPnt)
                        .strSetRecordKeyNo = strKeyNo
                        .strSetRecordName = strRecName
                        .intRecordTagType = intRecType
                        .intSetDataNo = intSetDataNo
                    End With
                    intSetDataNoPnt += 1
                Next

        End Select

        ' This second pass renumbers without gaps. A skipped record therefore leaves no empty name
        ' that would end Create_PostRequestXml's loop early.
        For intNtCount = 1 To cnORWEBAPI_XML_MAX_RECORD_COUNT
            With udtOrwebapiSetRecordData(intNtCount)
                strKeyNo = .strSetRecordKeyNo
                ' Staged records are contiguous, so the first empty key ends the copy.
                If strKeyNo = "" Then
                    Exit For
                Else
                    strRecName = .strSetRecordName
                    intRecType = .intRecordTagType
                    intSetDataNo = .intSetDataNo
                    ' Only open-close records are filtered. Open and close records are always
                    ' copied.
                    If intRecType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttOPEN_CLOSE Then
                        Select Case strRecName
                            Case "PublicInsurance_Information_child"
                                ' A public-insurance child is left out when its class (item 70) is
                                ' empty or numerically zero, e.g. "0" or "000". Non-numeric text
                                ' is kept.
                                If udtOrwebapiXmlKouhiInfo(intSetDataNo).udtItemData(70).strItemData = "" Then
                                    Continue For
                                Else
                                    Dim strValue As String = udtOrwebapiXmlKouhiInfo(intSetDataNo).udtItemData(70).strItemData
                                    If IsNumeric(strValue) Then
                                        ' A numeric class too large for Integer raises an error.
                                        ' The handler then returns 0, and only the records copied
                                        ' so far are rendered.
                                        If CInt(strValue) = 0 Then
                                            Continue For
                                        End If
                                    End If
                                End If
                            ' Patient ID children are not filtered here, because the empty-entry
                            ' check was already done while staging.
                            Case "Patient_ID_Information_child"

                        End Select
                    End If
                    ' Copies the record into the next free position and fills its item names
                    ' there.
                    Set_PostXmlRecordItemName(intReqType, intSetRecordPnt, strKeyNo, strRecName, intRecType, intSetDataNo)
                    intSetRecordPnt += 1
                End If
            End With
        Next
        ' Returns one more than the number of records copied, e.g. 5 for the four-record type 101
        ' layout. Create_PostRequestXml does not use the value.
        Return intSetRecordPnt
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　リクエストタイプより、セットレコードに対するデータ項目名をセットする
    '*　引数　：　1 - 
    '*　引数　：　2 - 
    '*　戻値　：　
    '**********************************************
    Private Sub Set_PostXmlRecordItemName(intReqType As Integer, intSetRecNo As Integer, strKeyNo As String, strRecordName As String, _
                                            intRecTagType As Integer, intSetDataNo As Integer)
        On Error GoTo PROC_ERR
        Dim intSetCount As Integer = 0
        Dim strItemName As String = ""

        With udtOrwebapiPostXmlData(intSetRecNo)
            .strRecordKeyNo = strKeyNo
            .strRecordName = strRecordName
            .intTagType = intRecTagType
            .intSetDataNo = intSetDataNo
            ' Each record gets a fresh item list, so names left at this position by a previous
            ' request are dropped.
            ReDim .udtItemData(cnORWEBAPI_MAX_ITEM_DATA_COUNT)
        End With

        ' Close records keep the empty item list and render only their closing tag.
        If intRecTagType = enORWEBAPI_POST_RECORD_TAG_TYPE.rcttCLOSE Then
        Else
            ' Names are set from 1, and the loop ends at the first position with no name, so lists
            ' have no gaps. Record names with no case here, such as patientlst2req, get no items.
            For intSetCount = 1 To cnORWEBAPI_MAX_ITEM_DATA_COUNT
                strItemName = ""
                Select Case strRecordName
                    ' Through Get_XmlItemNameToItemId, these map to item ids 1, 101, 102, 103, 91,
                    ' 93 and 105. Medical_Information is therefore written as a plain string item
                    ' with the value of item 105.
                    Case "acceptreq"            '受付情報
                        Select Case intSetCount
                            Case 1
                                strItemName = "Patient_ID"
                            Case 2
                                strItemName = "Acceptance_Date"
                            Case 3
                                strItemName = "Acceptance_Time"
                            Case 4
                                strItemName = "Acceptance_Id"
                            Case 5
                                strItemName = "Department_Code"
                            Case 6
                                strItemName = "Physician_Code"
                            Case 7
                                strItemName = "Medical_Information"
                        End Select
                    ' Twelve items only: the branch number and rates read from replies are not
                    ' sent.
                    Case "HealthInsurance_Information"         '健康保険情報
                        Select Case intSetCount
                            Case 1
                                strItemName = "Insurance_Combination_Number"
                            Case 2
                                strItemName = "InsuranceProvider_Class"
                            Case 3
                                strItemName = "InsuranceProvider_Number"
                            Case 4
                                strItemName = "InsuranceProvider_WholeName"
                            Case 5
                                strItemName = "HealthInsuredPerson_Symbol"
                            Case 6
                                strItemName = "HealthInsuredPerson_Number"
                            Case 7
                                strItemName = "HealthInsuredPerson_Continuation"
                            Case 8
                                strItemName = "HealthInsuredPerson_Assistance"
                            Case 9
                                strItemName = "RelationToInsuredPerson"
                            Case 10
                                strItemName = "HealthInsuredPerson_WholeName"
                            Case 11
                                strItemName = "Certificate_StartDate"
                            Case 12
                                strItemName = "Certificate_ExpiredDate"
                        End Select
                    ' Array records get their child's tag name as their only item.
                    ' Create_PostRequestXml writes no items for array records, except for
                    ' Doctor_Code.
                    Case "PublicInsurance_Information"          '公費情報
                        Select Case intSetCount
                            Case 1
                                strItemName = "PublicInsurance_Information_child"
                        End Select
                    Case "PublicInsurance_Information_child"
                        Select Case intSetCount
                            Case 1
                                strItemName = "PublicInsurance_Class"
                            Case 2
                                strItemName = "PublicInsurance_Name"
                            Case 3
                                strItemName = "PublicInsurer_Number"
                            Case 4
                                strItemName = "PublicInsuredPerson_Number"
                            Case 5
                                strItemName = "Certificate_IssuedDate"
                            Case 6
                                ' Only six of the eight fields read from replies are sent.
                                ' Certificate_ExpiredDate maps to item 62 of the entry.
                                strItemName = "Certificate_ExpiredDate"
                        End Select
                    Case "medicalreq"
                        Select Case intSetCount
                            Case 1
                                strItemName = "InOut"
                            Case 2
                                strItemName = "Patient_ID"
                            Case 3
                                strItemName = "Perform_Date"
                            Case 4
                                strItemName = "Perform_Time"
                            Case 5
                                strItemName = "Medical_Uid"
                        End Select
                    Case "Diagnosis_Information"
                        Select Case intSetCount
                            Case 1
                                strItemName = "Department_Code"
                            Case 2
                                strItemName = "Physician_Code"
                        End Select
                    Case "Disease_Information"
                        Select Case intSetCount
                            Case 1
                                strItemName = "Disease_Information_child"
                        End Select
                    Case "Disease_Information_child"            '病名情報
                        Select Case intSetCount
                            Case 1
                                strItemName = "Disease_Code"
                            Case 2
                                strItemName = "Disease_InOut"
                            Case 3
                                strItemName = "Disease_Name"
                            Case 4
                                strItemName = "Disease_Category"
                            Case 5
                                strItemName = "Disease_SuspectedFlag"
                            Case 6
                                strItemName = "Disease_StartDate"
                            Case 7
                                strItemName = "Disease_EndDate"
                            Case 8
                                strItemName = "Disease_OutCome"
                        End Select
                    Case "Medical_Information"
                        Select Case intSetCount
                            Case 1
                                strItemName = "Medical_Information_child"
                        End Select
                    Case "Medical_Information_child"            '診療行為
                        Select Case intSetCount
                            Case 1
                                strItemName = "Medical_Class"
                            Case 2
                                strItemName = "Medical_Class_Name"
                            Case 3
                                strItemName = "Medical_Class_Number"
                        End Select
                    Case "Medication_info"
                        Select Case intSetCount
                            Case 1
                                strItemName = "Medication_info_child"
                        End Select
                    Case "Medication_info_child"               '処方
                        Select Case intSetCount
                            Case 1
                                strItemName = "Medication_Code"
                            Case 2
                                strItemName = "Medication_Name"
                            Case 3
                                strItemName = "Medication_Number"
                            Case 4
                                strItemName = "Medication_Generic_Flg"
                        End Select
                    ' Doctor_Code renders this item, so the request holds <Doctor_Code_child
                    ' type="string"> with the value of item 408.
                    Case "Doctor_Code"
                        Select Case intSetCount
                            Case 1
                                strItemName = "Doctor_Code_child"
                        End Select
                    Case "Meal_Information"
                        Select Case intSetCount
                            Case 1
                                strItemName = "Meal_Information_child"
                        End Select
                    Case "Meal_Information_child"               '食事情報
                        Select Case intSetCount
                            Case 1
                                strItemName = "Meal_Time"
                            Case 2
                                strItemName = "Meal_Type"
                            Case 3
                                strItemName = "Meal_Dates"
                        End Select
                    Case "Patient_ID_Information"
                        Select Case intSetCount
                            Case 1
                                strItemName = "Patient_ID_Information_child"
                        End Select
                    Case "Patient_ID_Information_child"
                        Select Case intSetCount
                            ' The value written is the patient list entry, not item 1.
                            ' Create_PostRequestXml replaces it for Patient_ID_Information_child.
                            Case 1
                                strItemName = "Patient_ID"
                        End Select
                    Case "patientlst1req"
                        Select Case intSetCount
                            Case 1
                                ' These map to items 191, 192 and 193, so their values come from
                                ' dtXmlItemData.
                                strItemName = "Base_StartDate"
                            Case 2
                                strItemName = "Base_EndDate"
                            Case 3
                                strItemName = "Contain_TestPatient_Flag"
                        End Select
                End Select
                If strItemName = "" Then
                    Exit For
                End If
                udtOrwebapiPostXmlData(intSetRecNo).udtItemData(intSetCount).strItemName = strItemName
            Next
        End If
        Exit Sub
PROC_ERR:
    End Sub
    '**********************************************
    '*　機能　：　
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Public Function Get_XmlItemNameToItemId(strXmlItemName As String) As Integer
        On Error GoTo PROC_ERR
        Dim intXmlItemId As Integer = 0
        Dim intLoop As Integer = 0
        Dim strNxItemName As String = ""

        ' Example: "Patient_ID" stops at 1, and "Api_Result" is found at 991. An empty name never
        ' matches, because empty table entries are skipped, so it returns 0, as does any name not
        ' in the table.
        For intLoop = 1 To cnORWEBAPI_XML_MAX_ITEM_COUNT
            strNxItemName = Get_XmlItemIdToItemName(intLoop)
            If strNxItemName <> "" Then
                If strNxItemName = strXmlItemName Then
                    intXmlItemId = intLoop
                    Exit For
                End If
            End If
        Next
        Return intXmlItemId
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Private Function Check_PostData_PublicInsuranceInfoSetStauts() As Boolean
        On Error GoTo PROC_ERR
        Dim intLoop As Integer = 0
        Dim bolSetResult As Boolean = False

        ' Only entries 1-3 are checked, and entry 0 is never counted.
        For intLoop = 1 To cnORWEBAPI_PUBLIC_INSURANCE_INFO_MAX_COUNT
            With udtOrwebapiXmlKouhiInfo(intLoop).udtItemData(70)
                ' Non-numeric or empty classes do not count here, whereas InitSet_PostXmlRecord's
                ' filter keeps non-numeric text.
                If IsNumeric(.strItemData) Then
                    ' A numeric class too large for Integer raises an error. The function then
                    ' returns False, and the public-insurance records are left out.
                    If CInt(.strItemData) > 0 Then
                        bolSetResult = True
                        Exit For
                    End If
                End If
            End With
        Next
        Return bolSetResult
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　xmlデータ項目データの初期化
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Public Sub Clear_XmlItemData()
        On Error GoTo PROC_ERR
        Dim intLoop1 As Integer = 0

        ' Recreating all four input arrays wipes every request value, including the patient ID
        ' list. Reply data is left alone.
        ReDim udtOrwebapiXmlItemData(cnORWEBAPI_XML_MAX_ITEM_COUNT)
        ReDim udtOrwebapiXmlKouhiInfo(cnORWEBAPI_PUBLIC_INSURANCE_INFO_MAX_COUNT)
        ReDim udtOrwebapiXmlByomeiData(cnORWEBAPI_BYOMEI_DATA_MAX_COUNT)
        ReDim udtOrwebapiXmlPatientIdLists(cnORWEBAPI_PATIENT_ID_LIST_DATA_MAX_COUNT)
        ' Entry item arrays are created for entry 0 as well, so every index 0-3 can be read
        ' without error.
        For intLoop1 = 0 To cnORWEBAPI_PUBLIC_INSURANCE_INFO_MAX_COUNT
            ReDim udtOrwebapiXmlKouhiInfo(intLoop1).udtItemData(cnORWEBAPI_XML_MAX_ITEM_COUNT)
        Next
        For intLoop1 = 0 To cnORWEBAPI_BYOMEI_DATA_MAX_COUNT
            ReDim udtOrwebapiXmlByomeiData(intLoop1).udtItemData(cnORWEBAPI_XML_MAX_ITEM_COUNT)
        Next
' Reached on success too, so the sub simply ends either way.
PROC_ERR:
    End Sub
    '**********************************************
    '*　機能　：　XMLファイルから複数の患者情報を読込み設定する
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Private Function Get_ApiResultXml_PatientIdList(xPaIdList As XmlElement) As Boolean
        On Error GoTo PROC_ERR
        Dim xNodeA As XmlNodeList
        Dim xNodeB As XmlNodeList
        Dim strItemName As String = ""
        Dim strGetData As String = ""
        Dim intLoop As Integer = 0
        Dim intApiRespDataName As Integer = 0
        Dim intXmlItemId As Integer = 0
        Dim intListCount As Integer = 0

        xNodeA = xPaIdList.GetElementsByTagName("Patient_Information")
        If xNodeA.Count = 0 Then
            Return False
        End If
        ' Rows 0-99 match the 100 IDs that a type 106 request can send.
        ReDim udtOrwebapiResponsePatientIdList(cnORWEBAPI_PATIENT_ID_LIST_DATA_MAX_COUNT)
        ' Every row gets a fresh item array, so rows beyond those filled read back as empty.
        For intLoop = 0 To cnORWEBAPI_PATIENT_ID_LIST_DATA_MAX_COUNT
            ReDim udtOrwebapiResponsePatientIdList(intLoop).udtItemData(cnORWEBAPI_XML_MAX_ITEM_COUNT)
        Next
        intListCount = 0
        ' The row counter runs across all Patient_Information elements rather than restarting for
        ' each.
        For Each patinfo As XmlElement In xNodeA
            xNodeB = patinfo.GetElementsByTagName("Patient_Information_child")
            ' The first Patient_Information without children ends reading; any later ones are not
            ' read.
            If xNodeB.Count = 0 Then
                Exit For
            Else
                ' A 101st child overruns row 99. The handler then returns False with rows 0-99
                ' kept.
                For Each patInsuranceInfo As XmlElement In xNodeB
                    For intLoop2 = 1 To 5
                        Select Case intLoop2
                            Case 1
                                intApiRespDataName = 101
                            Case 2
                                intApiRespDataName = 102
                            Case 3
                                intApiRespDataName = 103
                            Case 4
                                intApiRespDataName = 104
                            Case 5
                                intApiRespDataName = 105
                        End Select
                        intXmlItemId = Get_ApiResponseDataIdToXmlItemId(intApiRespDataName)
                        strItemName = Get_XmlItemIdToItemName(intXmlItemId)
                        Dim selNode As XmlNodeList = patInsuranceInfo.GetElementsByTagName(strItemName)
                        If selNode.Count > 0 Then
                            strGetData = selNode.Item(0).InnerText
                        Else
                            strGetData = ""
                        End If
                        selNode = Nothing
                        ' For example, the first child's Patient_ID lands in row 0 under response
                        ' id 101, and its Sex lands under 105.
                        udtOrwebapiResponsePatientIdList(intListCount).udtItemData(intApiRespDataName).strItemData = strGetData
                    Next
                    intListCount += 1
                Next
            End If
        Next

        Return True
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Public Function Get_PatientNoToOrcaPatientId(strPaNo As String, intKanNoKeta As Integer) As String
        On Error GoTo PROC_ERR
        ' PadLeft adds zeros on the left up to the given width: "123" with width 5 gives "00123",
        ' and a longer number is returned unchanged. A Nothing number or a negative width raises,
        ' and the function returns Nothing.
        Dim strOrcaPatientId As String = strPaNo.PadLeft(intKanNoKeta, "0")

        Return strOrcaPatientId
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Public Function Get_MsDoctorCodeToOrcaPhysicianCode(strDrCode As String) As String
        On Error GoTo PROC_ERR
        ' Puts "1" in front of the code padded to four digits: "7" gives "10007", and "12345"
        ' gives "112345" without truncation.
        Dim strOrcaPhysicianCode As String = "1" & strDrCode.PadLeft(4, "0")

        Return strOrcaPhysicianCode
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　XMLファイルから更新があった患者一覧を読込み設定する
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Private Function Get_ApiResultXml_UpdatePatientList(xPaIdList As XmlElement) As Boolean
        On Error GoTo PROC_ERR
        Dim xNodeA As XmlNodeList
        Dim xNodeB As XmlNodeList
        Dim strItemName As String = ""
        Dim strGetData As String = ""
        Dim intLoop As Integer = 0
        Dim intApiRespDataName As Integer = 0
        Dim intXmlItemId As Integer = 0
        Dim intListCount As Integer = 0

        xNodeA = xPaIdList.GetElementsByTagName("Patient_Information")
        If xNodeA.Count = 0 Then
            Return False
        End If
        ' Rows 0-999, sized larger than for type 106. A child beyond row 999 raises, and the
        ' function returns False with the earlier rows kept.
        ReDim udtOrwebapiResponsePatientIdList(cnORWEBAPI_UPDATE_PATIENT_LIST_DATA_MAX_COUNT)
        For intLoop = 0 To cnORWEBAPI_UPDATE_PATIENT_LIST_DATA_MAX_COUNT
            ReDim udtOrwebapiResponsePatientIdList(intLoop).udtItemData(cnORWEBAPI_XML_MAX_ITEM_COUNT)
        Next
        intListCount = 0
        For Each patinfo As XmlElement In xNodeA
            xNodeB = patinfo.GetElementsByTagName("Patient_Information_child")
            ' The first Patient_Information without children ends reading, and any later ones are
            ' not read.
            If xNodeB.Count = 0 Then
                Exit For
            Else
                For Each patInsuranceInfo As XmlElement In xNodeB
                    For intLoop2 = 1 To 5
                        Select Case intLoop2
                            Case 1
                                intApiRespDataName = 101
                            Case 2
                                intApiRespDataName = 102
                            Case 3
                                intApiRespDataName = 103
                            Case 4
                                intApiRespDataName = 104
                            Case 5
                                intApiRespDataName = 105
                        End Select
                        intXmlItemId = Get_ApiResponseDataIdToXmlItemId(intApiRespDataName)
                        strItemName = Get_XmlItemIdToItemName(intXmlItemId)
                        Dim selNode As XmlNodeList = patInsuranceInfo.GetElementsByTagName(strItemName)
                        If selNode.Count > 0 Then
                            strGetData = selNode.Item(0).InnerText
                        Else
                            strGetData = ""
                        End If
                        selNode = Nothing
                        udtOrwebapiResponsePatientIdList(intListCount).udtItemData(intApiRespDataName).strItemData = strGetData
                    Next
                    intListCount += 1
                Next
            End If
        Next

        Return True
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　
    '*　引数　：　1 -
    '*　戻値　：　
    '**********************************************
    Private Function Get_ApiRequestRetCodeToMsgText(intRetCode As Integer) As String
        On Error GoTo PROC_ERR
        Dim strErrCodeMsg As String = ""

        ' These codes come from the caller, not from a reply. Code 1 gives the success text, 11
        ' the server connection error and 14 the upload error. Unlisted codes give "".
        Select Case intRetCode
            Case 1
                strErrCodeMsg = "成功"
            Case 11
                strErrCodeMsg = "ORCAサーバー接続エラー"
            Case 14
                strErrCodeMsg = "XMLファイルアップロードエラー"
            Case Else
        End Select
        Return strErrCodeMsg
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Public Function CreateXmlData_ErrMessage(strPmApiReqType As String, intCmdRetCode As Integer) As String
        ' Returns text laid out as a reply: <xmlio2> around the record named for the request type,
        ' with Api_Result holding the caller's code. Its Reskey is always "error". Any error
        ' returns Nothing.
        On Error GoTo PROC_ERR
        Dim strRetXmlText As String = ""
        Dim intLoop As Integer = 0
        Dim strRowText As String = ""
        Dim strRecName As String = ""
        ' Date and time come from the local clock of this machine.
        Dim strDateNow As String = Format(Now, "yyyy-MM-dd")
        Dim strTimeNow As String = Format(Now, "HH:mm:ss")
        Dim strCmdResultMsgText As String = ""

        ' The type arrives as a String and is converted to Integer for the lookup. Text that does
        ' not convert raises an error, and the function returns Nothing.
        strRecName = Get_ResponseXml_RequestTypeToRootRecordName(strPmApiReqType)    'XMLレコード名
        strCmdResultMsgText = Get_ApiRequestRetCodeToMsgText(intCmdRetCode)    'リクエストセット実行結果メッセージテキスト

        ' The reply is ten fixed rows, with row 1 the declaration and rows 3 and 9 the record
        ' tags.
        For intLoop = 1 To 10
            Select Case intLoop
                Case 1
                    strRowText = "<?xml version=""1.0"" encoding=""UTF-8""?>"
                Case 2
                    strRowText = "<xmlio2>"
                Case 3
                    strRowText = "<" & strRecName & " type=""record"">"
                Case 4
                    strRowText = "<Information_Date type=""string"">" & strDateNow & "</Information_Date>"
                Case 5
                    strRowText = "<Information_Time type=""string"">" & strTimeNow & "</Information_Time>"
                Case 6
                    ' The code is written as plain integer text, e.g. 11, and is not padded like a
                    ' server's "00".
                    strRowText = "<Api_Result type=""string"">" & intCmdRetCode & "</Api_Result>"
                Case 7
                    strRowText = "<Api_Result_Message type=""string"">" & strCmdResultMsgText & "</Api_Result_Message>"
                Case 8
                    ' Marks this reply as built locally rather than received, for readers that
                    ' check Reskey.
                    strRowText = "<Reskey type=""string"">error</Reskey>"
                Case 9
                    strRowText = "</" & strRecName & ">"
                Case 10
                    strRowText = "</xmlio2>"
            End Select
            ' Every row, the last included, ends with CR LF.
            strRetXmlText &= strRowText & vbCrLf
        Next

        Return strRetXmlText
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　リクエストタイプから名称文字列を取得する
    '*　引数　：　1 - APIのリクエストタイプ番号
    '*　戻値　：　APIリクエスト名称
    '**********************************************
    Public Function Get_ApiRequestTypeToName(intReqType As Integer) As String
        On Error GoTo PROC_ERR
        Dim strName As String = ""

        ' Covers more types than Get_ApiRequestTypeToApiUrl. For example, 111 has a name but no
        ' URL path. Unlisted types give "".
        Select Case intReqType
            Case 1
                strName = "患者情報"
            Case 101
                strName = "受付情報"
            Case 102
                strName = "受付情報:取消"
            Case 105
                strName = "患者一覧の取得"
            Case 106
                strName = "複数の患者情報取得"
            Case 107
                strName = "来院患者一覧"
            Case 111, 114
                strName = "病名情報:登録"
            Case 112, 115
                strName = "病名情報:取消"
            Case 113, 116
                strName = "病名情報:転帰"
            Case 121
                strName = "明細情報:登録"
            Case 122
                strName = "明細情報:変更"
            Case 123
                strName = "明細情報:取消"
            Case 131
                strName = "入院情報:登録"
            Case 132
                strName = "入院情報:退院"
            Case 133
                strName = "入院情報:転棟転室"
            Case 134
                strName = "入院情報:外泊"
            Case 141
                strName = "食事情報:登録"
            Case 144
                strName = "ADL情報:登録"
            Case 151
                strName = "点数情報:登録"
        End Select
        Return strName
PROC_ERR:
    End Function
    '**********************************************
    '*　機能　：　
    '*　引数　：　1 - 
    '*　戻値　：　
    '**********************************************
    Public Property dtResponseXml_ItemData(ByVal intItemId As Integer) As String
        Get
            ' The index is a response id: 1-3 for the header, 101-105 for patient fields, 110-114
            ' for the address. Assignments are ignored because the Set block is empty.
            dtResponseXml_ItemData = udtOrwebapiResponseXml.udtItemData(intItemId).strItemData
        End Get
        Set(ByVal value As String)
        End Set
    End Property

End Class
