Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Configuration
Imports System.Data.SqlClient

Imports CSSDKConnect
Imports CSSDKFuncDBQuery
Imports CSSDKFuncProcess
Imports CSSDKOrder


''' <summary>
''' Publishes back-office data as SOAP web methods (debtors, employees, items, price lists, stock,
''' open orders, invoices, pictures) and accepts sales orders through PostOrder. ASP.NET creates a
''' new instance of this class for each request, so each web method first calls Check4Logging to set
''' LogFile and LogActies. All of them except HelloWorld then call Connected to open MyConnection
''' before running queries. Results are arrays of the nested data classes, grown by one element per
''' row with ReDim Preserve; when no row is added the array is still Nothing and is returned that
''' way.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://services.example/Gate2Globe")> _
Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Values for LogActie's ShowAsError argument, which choose the marker written after the
    ''' timestamp: " ***" for ISERROR, four spaces for ISNOERROR and " ppp" for ISRAPPORTLINE. The
    ''' private helpers also pass ISRAPPORTLINE as the Niveau argument, which gives an indentation
    ''' of 3 * 3 = 9 spaces.
    ''' </summary>
    Const ISERROR = 1
    Const ISNOERROR = 2
    Const ISRAPPORTLINE = 3

    ''' <summary>
    ''' Shared across all instances, so concurrent requests, each with its own Service1 object, take
    ''' the same lock before appending to a log file. An instance field would give every request its
    ''' own lock and would let lines from parallel calls interleave.
    ''' </summary>
    Private Shared ReadOnly LogLock As New Object
    ''' <summary>
    ''' Set by Check4Logging from the LogBestandsnaam setting. While it is False, LogActie writes
    ''' nothing, so any LogActie call made before Check4Logging in a request is dropped.
    ''' </summary>
    Private LogActies As Boolean
    ''' <summary>
    ''' Full path of this request's log file, as computed by Check4Logging. When the configured name
    ''' contains a question mark, each call gets a separately named file.
    ''' </summary>
    Private LogFile As String = ""
    ''' <summary>
    ''' Created anew by every call to Connected. PostOrder and Dispose use it to disconnect
    ''' MyConnection again.
    ''' </summary>
    Private MyConnect As SDKConnect
    ''' <summary>
    ''' The SDK session handed to ConnectDirect in Connected and then to every
    ''' InitializeSDKConnection, CreateComponent and Initialize call in this class. It must be
    ''' connected before any query helper here runs, which is why the web methods call Connected
    ''' first.
    ''' </summary>
    Private MyConnection As SDKConnection

    ''' <summary>
    ''' Order number set by CreateOrder after a successful write (CheckOrd also sets it) and read by
    ''' PostOrder for its response. Because ASP.NET creates a new instance per request, it only
    ''' carries a value within the request that set it.
    ''' </summary>
    Private CurOrdNum As String
    Private curdeb As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call
    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Releases the designer container and, while a connection is still held, disconnects it. Most
    ''' web methods open a connection through Connected and never close it themselves, so their
    ''' connection ends here. PostOrder disconnects on its own and clears MyConnection, so the check
    ''' below skips a second disconnect for that call.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If (Not (components) Is Nothing) Then
                components.Dispose()
            End If
            If MyConnection IsNot Nothing Then
                MyConnect.Disconnect(MyConnection)
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Answers without touching the database. A caller can use it to check that the service is
    ''' reachable and, when LogBestandsnaam is set, that a log line gets written.
    ''' </summary>
    <WebMethod()> _
    Public Function HelloWorld() As String
        Check4Logging()
        LogActie("Webservice says: Hello World", 1, ISNOERROR)
        Return "Hello World"
    End Function

    ''' <summary>
    ''' Opens the connection and returns the message Connected produced: either the success text
    ''' with server and administration, or the reason the connection failed. The connection itself
    ''' stays open until Dispose.
    ''' </summary>
    <WebMethod()> _
    Public Function ConnectExact() As String
        Dim result As String = ""
        Check4Logging()
        Connected(result)

        Return result
    End Function

    ''' <summary>
    ''' Returns the debtors, each with its main contact, its delivery addresses and all its contact
    ''' persons. The main rows come from DBQ, and for each row two further queries run on DBQ2, so
    ''' the outer cursor is never reused while it is still being walked. A non-empty Modified keeps
    ''' only companies changed on or after that value. The result is Nothing when the connection
    ''' fails, the main query fails or no row matches.
    ''' </summary>
    <WebMethod()> _
      Public Function DebiteurGegevens(ByVal Modified As String) As DebGeg()
        Dim LAG() As Afleveradres
        Dim Deblist() As DebGeg
        Dim Cplist() As Contactpersonen
        Dim ALG As New Afleveradres, DG As New DebGeg, Cp As New Contactpersonen

        Dim ResultText As String = ""

        ' Two query objects are needed because the per-debtor address and contact queries run
        ' while the debtor result from DBQ is still being read. VB gives each variable in this
        ' declaration its own New instance.
        Dim DBQ, DBQ2 As New SDKDBQuery
        Dim oDBSql, oDBSqlCp As SDKQuery

        Dim nCtr As Long

        Dim SQLquery, SQLql As String

        Dim RecCnt As Long

        Check4Logging()
        LogActie("Ophalen Debiteur data gestart.", 1, ISNOERROR)

        ResultText = ""
        If Connected(ResultText) Then
            DBQ2.InitializeSDKConnection(MyConnection)
            DBQ.InitializeSDKConnection(MyConnection)

            ' Because of the INNER JOIN with cicntp on cnt_id, a debtor whose main contact id has
            ' no contact row is left out entirely. The debnr IS NOT NULL test limits the list to
            ' companies with a debtor number. NOLOCK reads do not wait for writers and may return
            ' uncommitted data.
            SQLquery = "SELECT c.debnr, c.cmp_name, c.cmp_fadd1, c.cmp_fpc, c.cmp_fcity, c.cmp_fctry, c.StateCode, c.cmp_tel, c.cnt_id, ci.FullName, ci.cnt_f_tel, ci.cnt_email,ci.cnt_f_name, ci.cnt_l_name, ci.cnt_m_name, c.PriceList, c.TextField7, c.textfield18, c.textfield19, c.numberfield1, c.DeliveryMethod, c.YesNofield1, c.YesNofield2, c.YesNofield3, c.YesNofield4, c.YesNofield5, c.ClassificationId, c.DefaultSelCode, c.cmp_e_mail, c.cmp_acc_man, c.CreditLine, c.cmp_status, c.Currency, c.PaymentCondition FROM cicmpy AS c WITH (nolock) INNER JOIN cicntp AS ci WITH (nolock) ON c.cnt_id = ci.cnt_id WHERE(c.debnr Is Not NULL)"
            ' An empty Modified returns the full list. Otherwise SqlText escapes the value and it
            ' is compared as a quoted literal against sysmodified, so it must be in a form SQL
            ' Server can convert to a date, such as year-month-day.
            If Modified <> "" Then
                SQLquery = SQLquery & " AND c.sysmodified >= '" & SqlText(Modified) & "'"
            End If

            oDBSql = DBQ.ExecuteSQL(SQLquery)
            ' The query object reports failure through ErrorSDKDBQuery, and this class treats an
            ' empty string there as success throughout. On failure the error is logged and the
            ' method returns Nothing.
            If DBQ.ErrorSDKDBQuery = "" Then
                nCtr = 0
                ' Rows are read from FetchFirst until EOF. When the loop body never runs, Deblist
                ' stays Nothing and is returned as such.
                oDBSql.FetchFirst()

                Do Until oDBSql.EOF
                    ' A fresh DebGeg is created for every row because the array stores references.
                    ' Reusing one object would leave every element pointing at the last debtor's
                    ' values.
                    DG = New DebGeg
                    DG.Debiteurnummer = oDBSql.vVar("c.debnr")
                    DG.Debiteurnaam = oDBSql.vVar("c.cmp_name")

                    ' Each nullable column is tested with IsDBNull and replaced by an empty string
                    ' or zero. Converting a DBNull to a String or a number in VB throws an
                    ' InvalidCastException, so these tests keep one NULL from failing the whole
                    ' call.
                    If IsDBNull(oDBSql.vVar("c.cmp_fadd1")) Then
                        DG.Adres = ""
                    Else
                        DG.Adres = oDBSql.vVar("c.cmp_fadd1")
                    End If

                    If IsDBNull(oDBSql.vVar("c.cmp_fpc")) Then
                        DG.Postcode = ""
                    Else
                        DG.Postcode = oDBSql.vVar("c.cmp_fpc")
                    End If

                    If IsDBNull(oDBSql.vVar("c.cmp_fcity")) Then
                        DG.Plaats = ""
                    Else
                        DG.Plaats = oDBSql.vVar("c.cmp_fcity")
                    End If

                    If IsDBNull(oDBSql.vVar("c.StateCode")) Then
                        DG.Provincie = ""
                    Else
                        DG.Provincie = oDBSql.vVar("c.StateCode")
                    End If

                    ' Landcode is declared as a String, so the 0 written for a NULL country
                    ' reaches the caller as the text "0", not as an empty string like the other
                    ' address fields.
                    If IsDBNull(oDBSql.vVar("c.cmp_fctry")) Then
                        DG.Landcode = 0
                    Else
                        DG.Landcode = oDBSql.vVar("c.cmp_fctry")
                    End If

                    If IsDBNull(oDBSql.vVar("c.cmp_e_mail")) Then
                        DG.Email = ""
                    Else
                        DG.Email = oDBSql.vVar("c.cmp_e_mail")
                    End If

                    If IsDBNull(oDBSql.vVar("c.cmp_tel")) Then
                        DG.Telefoonnummer = ""
                    Else
                        DG.Telefoonnummer = oDBSql.vVar("c.cmp_tel")
                    End If

                    If IsDBNull(oDBSql.vVar("ci.FullName")) Then
                        DG.Hoofdcontactpersoon = ""
                    Else
                        DG.Hoofdcontactpersoon = oDBSql.vVar("ci.FullName")
                    End If

                    If IsDBNull(oDBSql.vVar("ci.cnt_f_name")) Then
                        DG.ContactpersoonVoornaam = ""
                    Else
                        DG.ContactpersoonVoornaam = oDBSql.vVar("ci.cnt_f_name")
                    End If

                    If IsDBNull(oDBSql.vVar("ci.cnt_m_name")) Then
                        DG.ContactpersoonTussenvoegsel = ""
                    Else
                        DG.ContactpersoonTussenvoegsel = oDBSql.vVar("ci.cnt_m_name")
                    End If

                    If IsDBNull(oDBSql.vVar("ci.cnt_l_name")) Then
                        DG.ContactpersoonAchternaam = ""
                    Else
                        DG.ContactpersoonAchternaam = oDBSql.vVar("ci.cnt_l_name")
                    End If

                    If IsDBNull(oDBSql.vVar("ci.cnt_f_tel")) Then
                        DG.ContactpersoonTelefoonnummer = ""
                    Else
                        DG.ContactpersoonTelefoonnummer = oDBSql.vVar("ci.cnt_f_tel")
                    End If

                    If IsDBNull(oDBSql.vVar("ci.cnt_email")) Then
                        DG.ContactpersoonEmailadres = ""
                    Else
                        DG.ContactpersoonEmailadres = oDBSql.vVar("ci.cnt_email")
                    End If

                    If IsDBNull(oDBSql.vVar("c.PriceList")) Then
                        DG.Prijslijst = ""
                    Else
                        DG.Prijslijst = oDBSql.vVar("c.PriceList")
                    End If

                    If IsDBNull(oDBSql.vVar("c.DeliveryMethod")) Then
                        DG.Leverwijze = ""
                    Else
                        DG.Leverwijze = oDBSql.vVar("c.DeliveryMethod")
                    End If

                    If IsDBNull(oDBSql.vVar("c.YesNofield1")) Then
                        DG.UserYesNo_01 = ""
                    Else
                        DG.UserYesNo_01 = oDBSql.vVar("c.YesNofield1")
                    End If

                    If IsDBNull(oDBSql.vVar("c.YesNofield2")) Then
                        DG.UserYesNo_02 = ""
                    Else
                        DG.UserYesNo_02 = oDBSql.vVar("c.YesNofield2")
                    End If

                    If IsDBNull(oDBSql.vVar("c.YesNofield3")) Then
                        DG.UserYesNo_03 = ""
                    Else
                        DG.UserYesNo_03 = oDBSql.vVar("c.YesNofield3")
                    End If

                    If IsDBNull(oDBSql.vVar("c.YesNofield4")) Then
                        DG.UserYesNo_04 = ""
                    Else
                        DG.UserYesNo_04 = oDBSql.vVar("c.YesNofield4")
                    End If

                    If IsDBNull(oDBSql.vVar("c.YesNofield5")) Then
                        DG.UserYesNo_05 = ""
                    Else
                        DG.UserYesNo_05 = oDBSql.vVar("c.YesNofield5")
                    End If

                    If IsDBNull(oDBSql.vVar("c.ClassificationId")) Then
                        DG.ClassificationId = ""
                    Else
                        DG.ClassificationId = oDBSql.vVar("c.ClassificationId")
                    End If

                    If IsDBNull(oDBSql.vVar("c.DefaultSelCode")) Then
                        DG.DefaultSelCode = ""
                    Else
                        DG.DefaultSelCode = oDBSql.vVar("c.DefaultSelCode")
                    End If

                    ' Vertegenwoordiger is a Long, so the account manager column has to convert to
                    ' a number; NULL becomes 0.
                    If IsDBNull(oDBSql.vVar("c.cmp_acc_man")) Then
                        DG.Vertegenwoordiger = 0
                    Else
                        DG.Vertegenwoordiger = oDBSql.vVar("c.cmp_acc_man")
                    End If

                    If IsDBNull(oDBSql.vVar("c.CreditLine")) Then
                        DG.Kredietlimiet = 0
                    Else
                        DG.Kredietlimiet = oDBSql.vVar("c.CreditLine")
                    End If

                    ' Status, Valuta and Betalingsconditie are declared as String, so the 0
                    ' written for NULL in this block and the two after it reaches the caller as
                    ' "0".
                    If IsDBNull(oDBSql.vVar("c.cmp_status")) Then
                        DG.Status = 0
                    Else
                        DG.Status = oDBSql.vVar("c.cmp_status")
                    End If

                    If IsDBNull(oDBSql.vVar("c.Currency")) Then
                        DG.Valuta = 0
                    Else
                        DG.Valuta = oDBSql.vVar("c.Currency")
                    End If

                    If IsDBNull(oDBSql.vVar("c.PaymentCondition")) Then
                        DG.Betalingsconditie = 0
                    Else
                        DG.Betalingsconditie = oDBSql.vVar("c.PaymentCondition")
                    End If

                    ' Afleveradressen ophalen
                    LAG = Nothing

                    ' Fetches this debtor's delivery addresses (Type 'DEL'). The join requires
                    ' both a.Account = c.cmp_wwn and a.ContactPerson = c.cnt_id, so only addresses
                    ' whose contact person is the company's main contact are returned, and the
                    ' contact columns come from that person. The debtor number is taken from the
                    ' current outer row.
                    SQLql = "SELECT a.AddressLine1, a.AddressLine2, a.AddressLine3, a.PostCode, a.City, a.StateCode, a.County, a.Country, a.Phone, a.Fax, ci.FullName, ci.cnt_email, ci.cnt_f_tel,ci.cnt_f_name, ci.cnt_l_name, ci.cnt_m_name FROM Addresses AS a WITH (nolock) INNER JOIN cicmpy AS c WITH (nolock) ON a.Account = c.cmp_wwn AND a.ContactPerson = c.cnt_id INNER JOIN cicntp AS ci WITH (nolock) ON a.ContactPerson = ci.cnt_id WHERE (a.Type = 'DEL') AND (c.debnr = '" & oDBSql.sChar("debnr") & "')"

                    ' Runs on DBQ2 so the outer oDBSql from DBQ keeps its position. The same
                    ' oDBSqlCp variable is reused for the contacts query further down, after this
                    ' loop has finished with it.
                    oDBSqlCp = DBQ2.ExecuteSQL(SQLql)
                    If DBQ2.ErrorSDKDBQuery = "" Then
                        ' RecCnt restarts at zero for each debtor, matching LAG being cleared just
                        ' above, so each debtor's address array starts at index 0.
                        RecCnt = 0
                        oDBSqlCp.FetchFirst()

                        Do Until oDBSqlCp.EOF
                            ALG = New Afleveradres
                            If IsDBNull(oDBSqlCp.vVar("a.AddressLine1")) Then
                                ALG.Adres = ""
                            Else
                                ALG.Adres = oDBSqlCp.vVar("a.AddressLine1")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("a.PostCode")) Then
                                ALG.Postcode = ""
                            Else
                                ALG.Postcode = oDBSqlCp.vVar("a.PostCode")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("a.City")) Then
                                ALG.Plaats = ""
                            Else
                                ALG.Plaats = oDBSqlCp.vVar("a.City")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("a.StateCode")) Then
                                ALG.Provincie = ""
                            Else
                                ALG.Provincie = oDBSqlCp.vVar("a.StateCode")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("a.Country")) Then
                                ALG.Landcode = 0
                            Else
                                ALG.Landcode = oDBSqlCp.vVar("a.Country")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("ci.FullName")) Then
                                ALG.Contactpersoon = ""
                            Else
                                ALG.Contactpersoon = oDBSqlCp.vVar("ci.FullName")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("ci.cnt_f_name")) Then
                                ALG.ContactpersoonVoornaam = ""
                            Else
                                ALG.ContactpersoonVoornaam = oDBSqlCp.vVar("ci.cnt_f_name")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("ci.cnt_m_name")) Then
                                ALG.ContactpersoonTussenvoegsel = ""
                            Else
                                ALG.ContactpersoonTussenvoegsel = oDBSqlCp.vVar("ci.cnt_m_name")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("ci.cnt_l_name")) Then
                                ALG.ContactpersoonAchternaam = ""
                            Else
                                ALG.ContactpersoonAchternaam = oDBSqlCp.vVar("ci.cnt_l_name")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("ci.cnt_email")) Then
                                ALG.ContactpersoonEmailadres = ""
                            Else
                                ALG.ContactpersoonEmailadres = oDBSqlCp.vVar("ci.cnt_email")
                            End If

                            ' Here the address's own Phone column fills the contact telephone
                            ' field; the contact list below uses the person's cnt_f_tel instead.
                            If IsDBNull(oDBSqlCp.vVar("a.Phone")) Then
                                ALG.ContactpersoonTelefoonnummer = ""
                            Else
                                ALG.ContactpersoonTelefoonnummer = oDBSqlCp.vVar("a.Phone")
                            End If

                            ' ReDim Preserve grows the array to RecCnt + 1 elements and copies the
                            ' existing ones, so after n rows the indexes run from 0 to n - 1.
                            ReDim Preserve LAG(RecCnt)
                            LAG(RecCnt) = ALG

                            RecCnt = RecCnt + 1
                            oDBSqlCp.FetchNext()
                        Loop
                    End If

                    ' Stays Nothing when the debtor has no delivery addresses or the address query
                    ' failed.
                    DG.Afleveradressen = LAG

                    ' Contacpersonen ophalen
                    Cplist = Nothing

                    ' Lists every contact linked to the company through cmp_wwn, inactive ones
                    ' included; active_y is passed on so the caller can filter. This differs from
                    ' the address query, which accepts only the main contact.
                    SQLql = "SELECT c.debnr, ci.FullName, ci.cnt_f_tel, ci.cnt_email, ci.cnt_f_name, ci.cnt_l_name, ci.cnt_m_name, ci.active_y FROM cicmpy AS c WITH (nolock) INNER JOIN cicntp AS ci WITH (nolock) ON c.cmp_wwn = ci.cmp_wwn Where (c.debnr = '" & oDBSql.sChar("debnr") & "')"

                    oDBSqlCp = DBQ2.ExecuteSQL(SQLql)
                    If DBQ2.ErrorSDKDBQuery = "" Then
                        RecCnt = 0
                        oDBSqlCp.FetchFirst()

                        Do Until oDBSqlCp.EOF
                            Cp = New Contactpersonen

                            If IsDBNull(oDBSqlCp.vVar("ci.FullName")) Then
                                Cp.Contactpersoon = ""
                            Else
                                Cp.Contactpersoon = oDBSqlCp.vVar("ci.FullName")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("ci.cnt_f_name")) Then
                                Cp.ContactpersoonVoornaam = ""
                            Else
                                Cp.ContactpersoonVoornaam = oDBSqlCp.vVar("ci.cnt_f_name")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("ci.cnt_m_name")) Then
                                Cp.ContactpersoonTussenvoegsel = ""
                            Else
                                Cp.ContactpersoonTussenvoegsel = oDBSqlCp.vVar("ci.cnt_m_name")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("ci.cnt_l_name")) Then
                                Cp.ContactpersoonAchternaam = ""
                            Else
                                Cp.ContactpersoonAchternaam = oDBSqlCp.vVar("ci.cnt_l_name")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("ci.cnt_email")) Then
                                Cp.ContactpersoonEmailadres = ""
                            Else
                                Cp.ContactpersoonEmailadres = oDBSqlCp.vVar("ci.cnt_email")
                            End If

                            If IsDBNull(oDBSqlCp.vVar("ci.cnt_f_tel")) Then
                                Cp.ContactpersoonTelefoonnummer = ""
                            Else
                                Cp.ContactpersoonTelefoonnummer = oDBSqlCp.vVar("ci.cnt_f_tel")
                            End If

                            ' ContactpersoonAktief is a Long, so a NULL flag is reported as 0.
                            If IsDBNull(oDBSqlCp.vVar("ci.active_y")) Then
                                Cp.ContactpersoonAktief = 0
                            Else
                                Cp.ContactpersoonAktief = oDBSqlCp.vVar("ci.active_y")
                            End If

                            ReDim Preserve Cplist(RecCnt)
                            Cplist(RecCnt) = Cp

                            RecCnt = RecCnt + 1
                            oDBSqlCp.FetchNext()
                        Loop
                    Else
                        ' A failing contacts query is logged, but the debtor is still returned,
                        ' with Contactpersonenen left as Nothing.
                        LogActie(DBQ2.ErrorSDKDBQuery, 1, ISERROR)
                    End If

                    DG.Contactpersonenen = Cplist

                    ' The debtor is appended only after both child lists are attached, so every
                    ' element of Deblist is complete when added.
                    ReDim Preserve Deblist(nCtr)
                    Deblist(nCtr) = DG
                    nCtr = nCtr + 1

                    ' The outer cursor moves on only after both inner queries on DBQ2 are done for
                    ' this debtor.
                    oDBSql.FetchNext()
                Loop
            Else
                LogActie(DBQ.ErrorSDKDBQuery, 1, ISERROR)
            End If
        End If
        ' Clearing the locals only drops references; the connection stays open until Dispose.
        ' Deblist is Nothing when the connection fails, when the main query fails or when no row
        ' matches.
        DBQ = Nothing
        DBQ2 = Nothing
        DG = Nothing
        ALG = Nothing
        Return Deblist
    End Function

    ''' <summary>
    ''' Returns the employees of type 'E' from humres, optionally only those changed on or after
    ''' Modified, using the same row-to-object pattern as DebiteurGegevens. Returns Nothing when the
    ''' connection or the query fails or when no employee matches.
    ''' </summary>
    <WebMethod()> _
    Public Function MedewerkerGegevens(ByVal Modified As String) As MedGeg()
        Dim Medlist() As MedGeg
        Dim MG As New MedGeg

        Dim ResultText As String = ""

        Dim DBQ As New SDKDBQuery
        Dim oDBSql As SDKQuery
        Dim SQLquery As String
        Dim nCtr As Long

        Check4Logging()
        LogActie("Ophalen Medewerkers gestart.", 1, ISNOERROR)

        ResultText = ""
        If Connected(ResultText) Then
            DBQ.InitializeSDKConnection(MyConnection)

            ' The emp_type = 'E' condition always applies; the Modified filter is appended after
            ' it with AND.
            SQLquery = "Select res_id, fullname, sur_name, first_name, middle_name, initialen, mv1, mail, telnr_werk, telnr_werk2, BackOfficeBlocked, job_title, emp_type, sysmodified From humres With (nolock) Where (emp_type = 'E')"
            If Modified <> "" Then
                SQLquery = SQLquery & " AND sysmodified >= '" & SqlText(Modified) & "'"
            End If

            oDBSql = DBQ.ExecuteSQL(SQLquery)
            If DBQ.ErrorSDKDBQuery = "" Then
                nCtr = 0
                oDBSql.FetchFirst()

                Do Until oDBSql.EOF
                    ' A new MedGeg is created for every row because the array stores references,
                    ' as in DebiteurGegevens.
                    MG = New MedGeg
                    MG.Medewerkernummer = oDBSql.vVar("res_id")
                    MG.Naam = oDBSql.vVar("fullname")

                    If IsDBNull(oDBSql.vVar("sur_name")) Then
                        MG.Achternaam = ""
                    Else
                        MG.Achternaam = oDBSql.vVar("sur_name")
                    End If

                    If IsDBNull(oDBSql.vVar("first_name")) Then
                        MG.Voornaam = ""
                    Else
                        MG.Voornaam = oDBSql.vVar("first_name")
                    End If

                    If IsDBNull(oDBSql.vVar("middle_name")) Then
                        MG.Tussenvoegsel = ""
                    Else
                        MG.Tussenvoegsel = oDBSql.vVar("middle_name")
                    End If

                    If IsDBNull(oDBSql.vVar("initialen")) Then
                        MG.Initialen = ""
                    Else
                        MG.Initialen = oDBSql.vVar("initialen")
                    End If

                    If IsDBNull(oDBSql.vVar("mv1")) Then
                        MG.Geslacht = ""
                    Else
                        MG.Geslacht = oDBSql.vVar("mv1")
                    End If

                    If IsDBNull(oDBSql.vVar("mail")) Then
                        MG.Emailadres = ""
                    Else
                        MG.Emailadres = oDBSql.vVar("mail")
                    End If

                    If IsDBNull(oDBSql.vVar("telnr_werk")) Then
                        MG.Telefoonnummer = ""
                    Else
                        MG.Telefoonnummer = oDBSql.vVar("telnr_werk")
                    End If

                    If IsDBNull(oDBSql.vVar("telnr_werk2")) Then
                        MG.Telefoonnummer2 = ""
                    Else
                        MG.Telefoonnummer2 = oDBSql.vVar("telnr_werk2")
                    End If

                    ' BackOfficeBlocked is copied into Status, which is a String field, so a NULL
                    ' arrives as "0" and any other value as its text form.
                    If IsDBNull(oDBSql.vVar("BackOfficeBlocked")) Then
                        MG.Status = 0
                    Else
                        MG.Status = oDBSql.vVar("BackOfficeBlocked")
                    End If

                    If IsDBNull(oDBSql.vVar("job_title")) Then
                        MG.Functieomschrijving = ""
                    Else
                        MG.Functieomschrijving = oDBSql.vVar("job_title")
                    End If

                    ReDim Preserve Medlist(nCtr)
                    Medlist(nCtr) = MG
                    nCtr = nCtr + 1

                    oDBSql.FetchNext()
                Loop
            Else
                LogActie(DBQ.ErrorSDKDBQuery, 1, ISERROR)
            End If
        End If
        DBQ = Nothing
        MG = Nothing
        Return Medlist
    End Function

    ''' <summary>
    ''' Returns the items that match the condition in the ArtikelCriteria setting. Each item carries
    ''' description translations, classification codes, user fields, VAT data and its extra
    ''' descriptions from artext. The setting is read before logging starts, so a missing key throws
    ''' before anything is logged. An item appears only when it has a matching VAT code row and a
    ''' matching assortment row.
    ''' </summary>
    <WebMethod()> _
    Public Function ArtikelGegevens(ByVal Modified As String) As ArtData()
        Dim Artlist() As ArtData
        Dim AG As New ArtData
        Dim EOm As New ExtraOmschrijving

        Dim EOms() As ExtraOmschrijving
        Dim ResultText As String = ""

        Dim DBQ, DBQEOm As New SDKDBQuery
        Dim oDBSql, oDBSqlEOm As SDKQuery

        Dim SQLquery As String
        Dim SQLConS As String
        Dim nCtr, nCtr1 As Long

        Dim SettingsReader As New AppSettingsReader

        Dim VrdCode As String = ""
        ' AppSettingsReader.GetValue throws InvalidOperationException when the key is absent. The
        ' value is placed directly after "Where " in the query, so it must be a complete SQL
        ' condition on the joined tables; the Modified test is then appended after it with AND.
        VrdCode = SettingsReader.GetValue("ArtikelCriteria", (VrdCode.GetType))
        SettingsReader = Nothing

        Check4Logging()
        LogActie("Ophalen Artikel data gestart.", 1, ISNOERROR)

        ResultText = ""
        If Connected(ResultText) Then
            DBQEOm.InitializeSDKConnection(MyConnection)
            DBQ.InitializeSDKConnection(MyConnection)

            ' The INNER JOINs with btwtrs on SalesVatCode and with ItemAssortment on Assortment
            ' drop items that lack a matching VAT row or assortment row. Items.Description is
            ' aliased as IDesc so that it is not confused with ItemAssortment.Description, which
            ' the query also selects.
            SQLquery = "Select Items.ItemCode, Items.Description As IDesc, Items.Type, Items.Assortment, Items.Class_01, Items.Class_02, Items.Class_03, Items.Class_04, Items.Class_05, Items.Class_06, Items.Class_07, Items.Class_08, Items.Class_09, Items.Class_10, Items.aant_verp,  Items.SalesPackagePrice, Items.PackageDescription, Items.Condition, Items.UserField_01, Items.UserField_02, Items.UserField_03, Items.UserField_04, Items.UserField_05, Items.UserField_06, Items.UserField_07, " & _
                        " Items.UserField_08, Items.UserField_09, Items.UserField_10, Items.UserDate_01, Items.UserDate_02, Items.UserDate_03, Items.UserDate_04, Items.UserDate_05, Items.UserNumber_01, Items.UserNumber_02, " & _
                        " Items.UserNumber_03, Items.UserNumber_04, Items.UserNumber_05, Items.UserNumber_06, Items.UserNumber_07, Items.UserNumber_08, Items.UserNumber_09, Items.UserNumber_10, Items.UserNumber_11, " & _
                        " Items.UserNumber_12, Items.UserNumber_13, Items.UserYesNo_01, Items.UserYesNo_02, Items.UserYesNo_03, Items.UserYesNo_04, Items.UserYesNo_05, Items.LongDescription, Items.Picture, Items.PictureFilename, ItemAssortment.Description, " & _
                        " Items.Description_0, Items.Description_1, Items.Description_2, Items.Description_3, Items.Description_4, " & _
                        " btwtrs.btwper, btwtrs.exclus, Items.WareHouse " & _
                        "FROM Items With (nolock) INNER JOIN btwtrs On Items.SalesVatCode = btwtrs.btwtrans INNER JOIN ItemAssortment On Items.Assortment = ItemAssortment.Assortment " & _
                        "Where " & VrdCode
            ' An empty Modified returns every item that matches the configured condition.
            ' Otherwise the escaped value is compared with Items.Sysmodified as a quoted literal.
            If Modified <> "" Then
                SQLquery = SQLquery & " AND Items.Sysmodified>= '" & SqlText(Modified) & "'"
            End If

            oDBSql = DBQ.ExecuteSQL(SQLquery)
            If DBQ.ErrorSDKDBQuery = "" Then
                nCtr = 0
                oDBSql.FetchFirst()

                Do Until oDBSql.EOF
                    ' A new ArtData is created for every row, for the same reference reason as in
                    ' DebiteurGegevens.
                    AG = New ArtData
                    AG.Artikel = oDBSql.vVar("Items.ItemCode")
                    AG.Omschrijving = oDBSql.vVar("IDesc")

                    If IsDBNull(oDBSql.vVar("Items.Description_0")) Then
                        AG.Omschrijving_0 = ""
                    Else
                        AG.Omschrijving_0 = oDBSql.vVar("Items.Description_0")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Description_1")) Then
                        AG.Omschrijving_1 = ""
                    Else
                        AG.Omschrijving_1 = oDBSql.vVar("Items.Description_1")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Description_2")) Then
                        AG.Omschrijving_2 = ""
                    Else
                        AG.Omschrijving_2 = oDBSql.vVar("Items.Description_2")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Description_3")) Then
                        AG.Omschrijving_3 = ""
                    Else
                        AG.Omschrijving_3 = oDBSql.vVar("Items.Description_3")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Description_4")) Then
                        AG.Omschrijving_4 = ""
                    Else
                        AG.Omschrijving_4 = oDBSql.vVar("Items.Description_4")
                    End If

                    AG.Artikelgroep = oDBSql.sChar("Items.Assortment")
                    AG.Artikelgroepomschrijving = oDBSql.sChar("ItemAssortment.Description")

                    ' Verkoopprijs is a Double, so a NULL package price becomes 0.
                    If IsDBNull(oDBSql.vVar("Items.SalesPackagePrice")) Then
                        AG.Verkoopprijs = 0
                    Else
                        AG.Verkoopprijs = oDBSql.vVar("Items.SalesPackagePrice")
                    End If
                    AG.Verpakkingsomschrijving = oDBSql.vVar("Items.PackageDescription")

                    If IsDBNull(oDBSql.vVar("Items.Class_01")) Then
                        AG.Assort1 = ""
                    Else
                        AG.Assort1 = oDBSql.vVar("Items.Class_01")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Class_02")) Then
                        AG.Assort2 = ""
                    Else
                        AG.Assort2 = oDBSql.vVar("Items.Class_02")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Class_03")) Then
                        AG.Assort3 = ""
                    Else
                        AG.Assort3 = oDBSql.vVar("Items.Class_03")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Class_04")) Then
                        AG.Assort4 = ""
                    Else
                        AG.Assort4 = oDBSql.vVar("Items.Class_04")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Class_05")) Then
                        AG.Assort5 = ""
                    Else
                        AG.Assort5 = oDBSql.vVar("Items.Class_05")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Class_06")) Then
                        AG.Assort6 = ""
                    Else
                        AG.Assort6 = oDBSql.vVar("Items.Class_06")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Class_07")) Then
                        AG.Assort7 = ""
                    Else
                        AG.Assort7 = oDBSql.vVar("Items.Class_07")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Class_08")) Then
                        AG.Assort8 = ""
                    Else
                        AG.Assort8 = oDBSql.vVar("Items.Class_08")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Class_09")) Then
                        AG.Assort9 = ""
                    Else
                        AG.Assort9 = oDBSql.vVar("Items.Class_09")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Class_10")) Then
                        AG.Assort10 = ""
                    Else
                        AG.Assort10 = oDBSql.vVar("Items.Class_10")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserField_01")) Then
                        AG.UserField_01 = ""
                    Else
                        AG.UserField_01 = oDBSql.vVar("Items.UserField_01")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserField_02")) Then
                        AG.UserField_02 = ""
                    Else
                        AG.UserField_02 = oDBSql.vVar("Items.UserField_02")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserField_03")) Then
                        AG.UserField_03 = ""
                    Else
                        AG.UserField_03 = oDBSql.vVar("Items.UserField_03")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserField_04")) Then
                        AG.UserField_04 = ""
                    Else
                        AG.UserField_04 = oDBSql.vVar("Items.UserField_04")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserField_05")) Then
                        AG.UserField_05 = ""
                    Else
                        AG.UserField_05 = oDBSql.vVar("Items.UserField_05")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserField_06")) Then
                        AG.UserField_06 = ""
                    Else
                        AG.UserField_06 = oDBSql.vVar("Items.UserField_06")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserField_07")) Then
                        AG.UserField_07 = ""
                    Else
                        AG.UserField_07 = oDBSql.vVar("Items.UserField_07")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserField_08")) Then
                        AG.UserField_08 = ""
                    Else
                        AG.UserField_08 = oDBSql.vVar("Items.UserField_08")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserField_09")) Then
                        AG.UserField_09 = ""
                    Else
                        AG.UserField_09 = oDBSql.vVar("Items.UserField_09")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserField_10")) Then
                        AG.UserField_10 = ""
                    Else
                        AG.UserField_10 = oDBSql.vVar("Items.UserField_10")
                    End If

                    ' The UserDate and UserNumber values go into String fields. Dates and numbers
                    ' therefore reach the caller as the text VB's conversion produces under the
                    ' server's current culture, and NULL becomes an empty string.
                    If IsDBNull(oDBSql.vVar("Items.UserDate_01")) Then
                        AG.UserDate_01 = ""
                    Else
                        AG.UserDate_01 = oDBSql.vVar("Items.UserDate_01")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserDate_02")) Then
                        AG.UserDate_02 = ""
                    Else
                        AG.UserDate_02 = oDBSql.vVar("Items.UserDate_02")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserDate_03")) Then
                        AG.UserDate_03 = ""
                    Else
                        AG.UserDate_03 = oDBSql.vVar("Items.UserDate_03")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserDate_04")) Then
                        AG.UserDate_04 = ""
                    Else
                        AG.UserDate_04 = oDBSql.vVar("Items.UserDate_04")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserDate_05")) Then
                        AG.UserDate_05 = ""
                    Else
                        AG.UserDate_05 = oDBSql.vVar("Items.UserDate_05")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_01")) Then
                        AG.UserNumber_01 = ""
                    Else
                        AG.UserNumber_01 = oDBSql.vVar("Items.UserNumber_01")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_02")) Then
                        AG.UserNumber_02 = ""
                    Else
                        AG.UserNumber_02 = oDBSql.vVar("Items.UserNumber_02")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_03")) Then
                        AG.UserNumber_03 = ""
                    Else
                        AG.UserNumber_03 = oDBSql.vVar("Items.UserNumber_03")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_04")) Then
                        AG.UserNumber_04 = ""
                    Else
                        AG.UserNumber_04 = oDBSql.vVar("Items.UserNumber_04")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_05")) Then
                        AG.UserNumber_05 = ""
                    Else
                        AG.UserNumber_05 = oDBSql.vVar("Items.UserNumber_05")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_06")) Then
                        AG.UserNumber_06 = ""
                    Else
                        AG.UserNumber_06 = oDBSql.vVar("Items.UserNumber_06")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_07")) Then
                        AG.UserNumber_07 = ""
                    Else
                        AG.UserNumber_07 = oDBSql.vVar("Items.UserNumber_07")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_08")) Then
                        AG.UserNumber_08 = ""
                    Else
                        AG.UserNumber_08 = oDBSql.vVar("Items.UserNumber_08")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_09")) Then
                        AG.UserNumber_09 = ""
                    Else
                        AG.UserNumber_09 = oDBSql.vVar("Items.UserNumber_09")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_10")) Then
                        AG.UserNumber_10 = ""
                    Else
                        AG.UserNumber_10 = oDBSql.vVar("Items.UserNumber_10")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_11")) Then
                        AG.UserNumber_11 = ""
                    Else
                        AG.UserNumber_11 = oDBSql.vVar("Items.UserNumber_11")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_12")) Then
                        AG.UserNumber_12 = ""
                    Else
                        AG.UserNumber_12 = oDBSql.vVar("Items.UserNumber_12")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserNumber_13")) Then
                        AG.UserNumber_13 = ""
                    Else
                        AG.UserNumber_13 = oDBSql.vVar("Items.UserNumber_13")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserYesNo_01")) Then
                        AG.UserYesNo_01 = ""
                    Else
                        AG.UserYesNo_01 = oDBSql.vVar("Items.UserYesNo_01")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserYesNo_02")) Then
                        AG.UserYesNo_02 = ""
                    Else
                        AG.UserYesNo_02 = oDBSql.vVar("Items.UserYesNo_02")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserYesNo_03")) Then
                        AG.UserYesNo_03 = ""
                    Else
                        AG.UserYesNo_03 = oDBSql.vVar("Items.UserYesNo_03")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserYesNo_04")) Then
                        AG.UserYesNo_04 = ""
                    Else
                        AG.UserYesNo_04 = oDBSql.vVar("Items.UserYesNo_04")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.UserYesNo_05")) Then
                        AG.UserYesNo_05 = ""
                    Else
                        AG.UserYesNo_05 = oDBSql.vVar("Items.UserYesNo_05")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.LongDescription")) Then
                        AG.LongDescription = ""
                    Else
                        AG.LongDescription = oDBSql.vVar("Items.LongDescription")
                    End If

                    ' A filename is reported only when the item actually has picture data. If
                    ' either column is NULL the field is empty, so a non-empty PictureFilename
                    ' indicates that a picture is stored for the item.
                    If IsDBNull(oDBSql.vVar("Items.PictureFilename")) Or IsDBNull(oDBSql.vVar("Items.Picture")) Then
                        AG.PictureFilename = ""
                    Else
                        AG.PictureFilename = oDBSql.vVar("Items.PictureFilename")
                    End If

                    ' A NULL VAT percentage gives 0; otherwise the value is read as a Double.
                    If IsDBNull(oDBSql.vVar("btwtrs.btwper")) Then
                        AG.BtwPercentage = 0
                    Else
                        AG.BtwPercentage = oDBSql.dDouble("btwtrs.btwper")
                    End If

                    ' A NULL exclusive flag defaults to "N"; otherwise the btwtrs.exclus text is
                    ' passed through unchanged.
                    If IsDBNull(oDBSql.vVar("btwtrs.exclus")) Then
                        AG.InofExcl = "N"
                    Else
                        AG.InofExcl = oDBSql.sChar("btwtrs.exclus")
                    End If

                    If IsDBNull(oDBSql.vVar("Items.Warehouse")) Then
                        AG.WareHouse = ""
                    Else
                        AG.WareHouse = oDBSql.sChar("Items.Warehouse")
                    End If

                    ' The counter and the extra-description array are reset for every item. As a
                    ' result, an item without artext rows reports Nothing instead of the previous
                    ' item's list.
                    nCtr1 = 0

                    ReDim Preserve EOms(nCtr1)
                    EOms = Nothing

                    ' Extra descriptions are fetched per item on DBQEOm, a second query object,
                    ' because the item cursor on DBQ is still open. ORDER BY ex_artcode returns
                    ' them sorted by code.
                    SQLConS = "SELECT ex_artcode, tekst From artext with (nolock) Where (artcode = '" & oDBSql.sChar("Items.ItemCode") & "') ORDER BY ex_artcode"
                    oDBSqlEOm = DBQEOm.ExecuteSQL(SQLConS)
                    If DBQEOm.ErrorSDKDBQuery = "" Then
                        oDBSqlEOm.FetchFirst()

                        Do Until oDBSqlEOm.EOF
                            EOm = New ExtraOmschrijving


                            If IsDBNull(oDBSqlEOm.vVar("ex_artcode")) Then
                                EOm.Code = ""
                            Else
                                EOm.Code = oDBSqlEOm.vVar("ex_artcode")
                            End If

                            If IsDBNull(oDBSqlEOm.vVar("tekst")) Then
                                EOm.Omschrijving = ""
                            Else
                                EOm.Omschrijving = oDBSqlEOm.vVar("tekst")
                            End If

                            ReDim Preserve EOms(nCtr1)
                            EOms(nCtr1) = EOm

                            nCtr1 = nCtr1 + 1
                            oDBSqlEOm.FetchNext()
                        Loop
                    End If
                    ' Nothing when the item has no extra descriptions or when their query failed.
                    AG.ExtraOmschrijvingen = EOms

                    ' Appends the completed item. nCtr counts items, while nCtr1 counts the extra
                    ' descriptions of the current item only.
                    ReDim Preserve Artlist(nCtr)
                    Artlist(nCtr) = AG
                    nCtr = nCtr + 1

                    oDBSql.FetchNext()
                Loop
            Else
                LogActie(DBQ.ErrorSDKDBQuery, 1, ISERROR)
            End If
        End If
        DBQ = Nothing
        AG = Nothing
        ' Nothing when the connection fails, when the item query fails or when no item matches the
        ' condition.
        Return Artlist
    End Function

    ''' <summary>
    ''' Returns every row of ItemClasses as an Assortments object holding ClassID, ItemClassCode and
    ''' Description, with no filter. Returns Nothing when the connection or the query fails, or when
    ''' the table is empty.
    ''' </summary>
    <WebMethod()> _
   Public Function AssortimentGegevens() As Assortments()
        Dim Asslist() As Assortments
        Dim Ass As New Assortments


        Dim ResultText As String = ""

        Dim DBQ As New SDKDBQuery
        Dim oDBSql As SDKQuery
        Dim SQLquery As String
        Dim nCtr As Long

        Check4Logging()
        LogActie("Ophalen Assortiment data gestart.", 1, ISNOERROR)

        ResultText = ""
        If Connected(ResultText) Then
            DBQ.InitializeSDKConnection(MyConnection)

            SQLquery = "Select ClassID, ItemClassCode, Description FROM ItemClasses With (nolock)"

            oDBSql = DBQ.ExecuteSQL(SQLquery)
            If DBQ.ErrorSDKDBQuery = "" Then
                nCtr = 0
                oDBSql.FetchFirst()

                Do Until oDBSql.EOF
                    ' A fresh object is created per row because Asslist stores references.
                    Ass = New Assortments
                    Ass.Assortiment = oDBSql.vVar("ClassID")
                    Ass.Code = oDBSql.vVar("ItemClassCode")
                    Ass.Omschrijving = oDBSql.vVar("Description")

                    ReDim Preserve Asslist(nCtr)
                    Asslist(nCtr) = Ass
                    nCtr = nCtr + 1

                    oDBSql.FetchNext()
                Loop
            End If
        End If
        DBQ = Nothing
        Ass = Nothing
        Return Asslist
    End Function

    ''' <summary>
    ''' Returns every item assortment from ItemAssortment with its code and its five description
    ''' translations; NULL descriptions become empty strings. Returns Nothing when the connection or
    ''' the query fails, or when the table is empty.
    ''' </summary>
    <WebMethod()> _
   Public Function Artikelgroepen() As Artgroepen()
        Dim Asslist() As Artgroepen
        Dim Ass As New Artgroepen

        Dim ResultText As String = ""

        Dim DBQ As New SDKDBQuery
        Dim oDBSql As SDKQuery
        Dim SQLquery As String
        Dim nCtr As Long

        Check4Logging()
        LogActie("Ophalen Artikelgroep data gestart.", 1, ISNOERROR)

        ResultText = ""
        If Connected(ResultText) Then
            DBQ.InitializeSDKConnection(MyConnection)

            SQLquery = "SELECT Assortment, Code, Description_0, Description_1, Description_2, Description_3, Description_4 FROM ItemAssortment With (nolock)"

            oDBSql = DBQ.ExecuteSQL(SQLquery)
            If DBQ.ErrorSDKDBQuery = "" Then
                nCtr = 0
                oDBSql.FetchFirst()

                Do Until oDBSql.EOF
                    Ass = New Artgroepen
                    Ass.Artkelgroep = oDBSql.vVar("Assortment")
                    Ass.Code = oDBSql.vVar("Code")

                    If IsDBNull(oDBSql.vVar("Description_0")) Then
                        Ass.Description_0 = ""
                    Else
                        Ass.Description_0 = oDBSql.vVar("Description_0")
                    End If

                    If IsDBNull(oDBSql.vVar("Description_1")) Then
                        Ass.Description_1 = ""
                    Else
                        Ass.Description_1 = oDBSql.vVar("Description_1")
                    End If

                    If IsDBNull(oDBSql.vVar("Description_2")) Then
                        Ass.Description_2 = ""
                    Else
                        Ass.Description_2 = oDBSql.vVar("Description_2")
                    End If

                    If IsDBNull(oDBSql.vVar("Description_3")) Then
                        Ass.Description_3 = ""
                    Else
                        Ass.Description_3 = oDBSql.vVar("Description_3")
                    End If

                    If IsDBNull(oDBSql.vVar("Description_4")) Then
                        Ass.Description_4 = ""
                    Else
                        Ass.Description_4 = oDBSql.vVar("Description_4")
                    End If

                    ReDim Preserve Asslist(nCtr)
                    Asslist(nCtr) = Ass
                    nCtr = nCtr + 1

                    oDBSql.FetchNext()
                Loop
            End If
        End If
        DBQ = Nothing
        Ass = Nothing
        Return Asslist
    End Function

    ''' <summary>
    ''' Returns item pictures. With an empty first code it returns every item that has a picture;
    ''' otherwise it returns the items whose code equals any of the ten arguments, passed as bound
    ''' parameters. Code, description and filename come from the SDK query, while the picture bytes
    ''' for each item are read by GetPictureData over a separate ADO.NET connection.
    ''' </summary>
    <WebMethod()> _
   Public Function GetPicture(ByVal Article As String, ByVal Article2 As String, ByVal Article3 As String, ByVal Article4 As String, ByVal Article5 As String, ByVal Article6 As String, ByVal Article7 As String, ByVal Article8 As String, ByVal Article9 As String, ByVal Article10 As String) As PictureData()
        Dim PictList() As PictureData
        Dim Pict As PictureData

        Dim ResultText As String = ""

        Dim DBQ As New SDKDBQuery
        Dim oDBSql As SDKQuery
        Dim SQLStatement As String
        Dim nCtr As Long

        Check4Logging()
        LogActie("Ophalen Plaatje data gestart.", 1, ISNOERROR)

        ResultText = ""
        If Connected(ResultText) Then
            DBQ.InitializeSDKConnection(MyConnection)

            ' The other nine arguments are ignored when Article is empty, so this branch returns
            ' every item that has a stored picture, each row carrying its full picture bytes.
            If Article = "" Then
                SQLStatement = "SELECT Itemcode, Description, PictureFilename FROM Items WITH (NOLOCK) WHERE Picture IS NOT NULL"
                oDBSql = DBQ.ExecuteSQL(SQLStatement)
            Else
                SQLStatement = "SELECT Itemcode, Description, PictureFilename FROM Items WITH (NOLOCK) WHERE ItemCode IN (?,?,?,?,?,?,?,?,?,?)"

                ' The comma-separated name list and the object array follow the same order as the
                ' ten question-mark placeholders. Adding or removing an argument therefore means
                ' changing all three in step.
                oDBSql = DBQ.ExecuteParamSQL(SQLStatement, "Article,Article2,Article3,Article4,Article5,Article6,Article7,Article8,Article9,Article10", New Object() {Article, Article2, Article3, Article4, Article5, Article6, Article7, Article8, Article9, Article10})
            End If

            If DBQ.ErrorSDKDBQuery = "" Then
                nCtr = 0
                oDBSql.FetchFirst()

                Do Until oDBSql.EOF
                    Pict = New PictureData
                    Pict.Artikel = oDBSql.sChar("ItemCode")
                    Pict.Omschrijving = oDBSql.sChar("Description")
                    ' Each row costs its own connection and query in GetPictureData. Picture is
                    ' Nothing when the item has no picture or the read failed.
                    Pict.Picture = GetPictureData(oDBSql.sChar("ItemCode"))
                    Pict.Bestandsnaam = oDBSql.sChar("PictureFilename")

                    ' Appended in query order; PictList is Nothing when no row came back.
                    ReDim Preserve PictList(nCtr)
                    PictList(nCtr) = Pict
                    nCtr = nCtr + 1

                    oDBSql.FetchNext()
                Loop
            End If
        End If
        DBQ = Nothing
        Return PictList
    End Function

    ''' <summary>
    ''' Reads the Picture column of one item with a parameterised ADO.NET command, outside the SDK
    ''' session. Returns Nothing when no row matches, when the column is NULL, or when any exception
    ''' occurs; exceptions are logged and not rethrown.
    ''' </summary>
    Private Function GetPictureData(ByVal Artikel As String) As Byte()
        Dim ConS As String

        Dim myConnection As New SqlConnection
        Dim myCommand As New SqlCommand
        Dim myReader As SqlDataReader
        Dim Picture() As Byte

        Try
            Picture = Nothing

            ' The connection string comes from the connectionStrings section, not from the
            ' SQLServer and Administratie settings used by Connected. The two have to point at the
            ' same database for the pictures to belong to the items listed by the SDK query.
            ConS = System.Configuration.ConfigurationManager.ConnectionStrings("Globe").ConnectionString
            myConnection.ConnectionString = ConS
            myConnection.Open()

            myCommand.Connection = myConnection
            myCommand.CommandText = "SELECT Picture FROM items WITH (NOLOCK) WHERE ItemCode = @Artikel"
            myCommand.Parameters.AddWithValue("Artikel", Artikel)

            myReader = myCommand.ExecuteReader()
            If myReader.Read Then
                ' The If operator yields Nothing for a NULL column; otherwise the column value is
                ' converted to the Byte() result.
                Picture = If(IsDBNull(myReader("Picture")), Nothing, myReader("Picture"))
            End If
            myReader.Close()

        Catch ex As Exception
            ' Logged at level ISRAPPORTLINE, which means nine spaces of indentation, with the
            ' error marker.
            LogActie(ex.Message, ISRAPPORTLINE, ISERROR)
            Picture = Nothing
        Finally
            ' Finally closes the connection even when Open, ExecuteReader or Read throws; closing
            ' a SqlConnection that never opened does nothing.
            myConnection.Close()
        End Try

        myCommand = Nothing
        myConnection = Nothing
        Return Picture
    End Function

    ''' <summary>
    ''' Lists all price lists from stfoms with their code and the oms30_0 description. Returns
    ''' Nothing when the connection or the query fails, or when there are no lists.
    ''' </summary>
    <WebMethod()> _
    Public Function Prijslijsten() As PrijslijstenDat()
        Dim DBQ As New SDKDBQuery
        Dim oDBSql As SDKQuery
        Dim SQLquery As String
        Dim nCtr As Long

        Dim ResultText As String = ""
        Dim PrsEntry As New PrijslijstenDat

        Dim PrsEntries() As PrijslijstenDat


        Check4Logging()
        LogActie("Ophalen Prijslijst data gestart.", 1, ISNOERROR)

        ResultText = ""
        If Connected(ResultText) Then
            DBQ.InitializeSDKConnection(MyConnection)

            SQLquery = "Select prijslijst, oms30_0 FROM stfoms With (nolock)"
            oDBSql = DBQ.ExecuteSQL(SQLquery)
            If DBQ.ErrorSDKDBQuery = "" Then
                nCtr = 0
                oDBSql.FetchFirst()

                Do Until oDBSql.EOF
                    PrsEntry = New PrijslijstenDat
                    PrsEntry.Prijslijst = oDBSql.sChar("prijslijst")
                    PrsEntry.Omschrijving = oDBSql.sChar("oms30_0")

                    ReDim Preserve PrsEntries(nCtr)
                    PrsEntries(nCtr) = PrsEntry
                    nCtr = nCtr + 1

                    oDBSql.FetchNext()
                Loop
            End If
        End If
        DBQ = Nothing
        Return PrsEntries
    End Function


    ''' <summary>
    ''' Returns one price list together with all its lines from staffl. The header query filters on
    ''' the given code, and for each header row the lines are read on DBQl while the header cursor
    ''' on DBQ stays open. Each line carries up to ten quantity/price tiers, its validity period,
    ''' and the item's package price looked up through GetVkp.
    ''' </summary>
    <WebMethod()> _
    Public Function Prijslijst(ByVal PrsLst As String) As PrijslijstenData()
        Dim DBQ, DBQl As New SDKDBQuery
        Dim oDBSql, oDBSqlLn As SDKQuery
        Dim SQLquery, SQLQueryLn As String
        Dim nCtr, nCtr1 As Long

        Dim ResultText As String = ""
        Dim PrsTData As New PrijslijstenData

        Dim PrsTDList() As PrijslijstenData
        Dim ArtPrsList() As ArtPrijsData
        Dim ArtPsData As New ArtPrijsData


        Check4Logging()
        LogActie("Ophalen Prijslijst data gestart.", 1, ISNOERROR)

        ResultText = ""
        If Connected(ResultText) Then
            DBQl.InitializeSDKConnection(MyConnection)
            DBQ.InitializeSDKConnection(MyConnection)

            ' An unknown code yields no header row, so the method returns Nothing.
            SQLquery = "SELECT prijslijst, oms30_0 FROM stfoms with (nolock) where prijslijst = '" & SqlText(PrsLst) & "'"

            oDBSql = DBQ.ExecuteSQL(SQLquery)
            If DBQ.ErrorSDKDBQuery = "" Then
                nCtr = 0
                oDBSql.FetchFirst()

                Do Until oDBSql.EOF
                    PrsTData = New PrijslijstenData
                    PrsTData.Prijslijst = oDBSql.sChar("prijslijst")
                    PrsTData.Omschrijving = oDBSql.sChar("oms30_0")

                    ' The line query uses the list code as it is stored in the header row rather
                    ' than the caller's argument.
                    SQLQueryLn = "SELECT artcode, kort_pbn, aantal1, bedr1, aantal2, bedr2, aantal3, bedr3, aantal4, bedr4, aantal5, bedrag5, quantity6, price6, quantity7, price7, " & _
                                    " quantity8, price8, quantity9, price9, quantity10, price10, validfrom, validto, linetype FROM staffl with (nolock) WHERE (prijslijst = '" & oDBSql.sChar("prijslijst") & "')"

                    oDBSqlLn = DBQl.ExecuteSQL(SQLQueryLn)
                    If DBQl.ErrorSDKDBQuery = "" Then
                        nCtr1 = 0
                        oDBSqlLn.FetchFirst()

                        Do Until oDBSqlLn.EOF
                            ArtPsData = New ArtPrijsData

                            ' A linetype of 1 marks a line for a single item, whose code is in
                            ' artcode. For any other linetype the item code is left empty and the
                            ' group is cut out of artcode: Mid(s, 21, 10) returns the 10
                            ' characters starting at position 21, or fewer when the string is
                            ' shorter.
                            If oDBSqlLn.nLong("linetype") = 1 Then
                                ArtPsData.artcode = oDBSqlLn.sChar("artcode")
                                ArtPsData.Artikelgroep = ""
                            Else
                                ArtPsData.artcode = ""
                                ArtPsData.Artikelgroep = Mid(oDBSqlLn.sChar("artcode"), 21, 10)

                            End If


                            ' GetVkp receives the full artcode for both line types and returns 0
                            ' when no item has that exact code.
                            ArtPsData.Verkoopprijs = GetVkp(oDBSqlLn.sChar("artcode"))

                            ArtPsData.TypeKort = oDBSqlLn.sChar("kort_pbn")
                            ' The ten tiers are read as quantity/amount pairs. The column names
                            ' change from aantal/bedr to quantity/price after the fifth tier, and
                            ' the fifth amount column is named bedrag5.
                            ArtPsData.Aantal1 = oDBSqlLn.dDouble("aantal1")
                            ArtPsData.Prijs1 = oDBSqlLn.dDouble("bedr1")
                            ArtPsData.Aantal2 = oDBSqlLn.dDouble("aantal2")
                            ArtPsData.Prijs2 = oDBSqlLn.dDouble("bedr2")
                            ArtPsData.Aantal3 = oDBSqlLn.dDouble("aantal3")
                            ArtPsData.Prijs3 = oDBSqlLn.dDouble("bedr3")
                            ArtPsData.Aantal4 = oDBSqlLn.dDouble("aantal4")
                            ArtPsData.Prijs4 = oDBSqlLn.dDouble("bedr4")
                            ArtPsData.Aantal5 = oDBSqlLn.dDouble("aantal5")
                            ArtPsData.Prijs5 = oDBSqlLn.dDouble("bedrag5")
                            ArtPsData.Aantal6 = oDBSqlLn.dDouble("quantity6")
                            ArtPsData.Prijs6 = oDBSqlLn.dDouble("price6")
                            ArtPsData.Aantal7 = oDBSqlLn.dDouble("quantity7")
                            ArtPsData.Prijs7 = oDBSqlLn.dDouble("price7")
                            ArtPsData.Aantal8 = oDBSqlLn.dDouble("quantity8")
                            ArtPsData.Prijs8 = oDBSqlLn.dDouble("price8")
                            ArtPsData.Aantal9 = oDBSqlLn.dDouble("quantity9")
                            ArtPsData.Prijs9 = oDBSqlLn.dDouble("price9")
                            ArtPsData.Aantal10 = oDBSqlLn.dDouble("quantity10")
                            ArtPsData.Prijs10 = oDBSqlLn.dDouble("price10")

                            ' A NULL start date becomes a fixed early date and a NULL end date a
                            ' fixed far-future date, so every line reaches the caller with a
                            ' closed validity period.
                            If IsDBNull(oDBSqlLn.vVar("validfrom")) Then
                                ArtPsData.Startdatum = CDate("1900-01-01")
                            Else
                                ArtPsData.Startdatum = oDBSqlLn.sDate("validfrom")
                            End If

                            If IsDBNull(oDBSqlLn.vVar("validto")) Then
                                ArtPsData.Einddatum = CDate("2100-12-31")
                            Else
                                ArtPsData.Einddatum = oDBSqlLn.sDate("validto")
                            End If

                            ' nCtr1 restarts at 0 for each header row, so the line array is filled
                            ' from index 0.
                            ReDim Preserve ArtPrsList(nCtr1)
                            ArtPrsList(nCtr1) = ArtPsData

                            nCtr1 = nCtr1 + 1
                            oDBSqlLn.FetchNext()
                        Loop
                    End If
                    ' Nothing when the list has no lines or when the line query failed.
                    PrsTData.Arikelen = ArtPrsList

                    ReDim Preserve PrsTDList(nCtr)
                    PrsTDList(nCtr) = PrsTData
                    nCtr = nCtr + 1

                    oDBSql.FetchNext()
                Loop
            End If
        End If
        DBQ = Nothing
        DBQl = Nothing
        ArtPsData = Nothing
        Return PrsTDList
    End Function

    ''' <summary>
    ''' Works like Prijslijst, but the lines can be limited to those valid in a period. An empty
    ''' Vandatum or Totdatum drops that side of the filter, and a line whose boundary is NULL always
    ''' passes on that side.
    ''' </summary>
    <WebMethod()> _
    Public Function PrijslijstValid(ByVal PrsLst As String, ByVal Vandatum As String, ByVal Totdatum As String) As PrijslijstenData()
        Dim DBQ, DBQl As New SDKDBQuery
        Dim oDBSql, oDBSqlLn As SDKQuery
        Dim SQLquery, SQLQueryLn As String
        Dim nCtr, nCtr1 As Long

        Dim ResultText As String = ""
        Dim PrsTData As New PrijslijstenData

        Dim PrsTDList() As PrijslijstenData
        Dim ArtPrsList() As ArtPrijsData
        Dim ArtPsData As New ArtPrijsData


        Check4Logging()
        LogActie("Ophalen PrijslijstValid data gestart.", 1, ISNOERROR)

        ResultText = ""
        If Connected(ResultText) Then
            DBQl.InitializeSDKConnection(MyConnection)
            DBQ.InitializeSDKConnection(MyConnection)

            SQLquery = "SELECT prijslijst, oms30_0 FROM stfoms with (nolock) where prijslijst = '" & SqlText(PrsLst) & "'"

            oDBSql = DBQ.ExecuteSQL(SQLquery)
            If DBQ.ErrorSDKDBQuery = "" Then
                nCtr = 0
                oDBSql.FetchFirst()

                Do Until oDBSql.EOF
                    PrsTData = New PrijslijstenData
                    PrsTData.Prijslijst = oDBSql.sChar("prijslijst")
                    PrsTData.Omschrijving = oDBSql.sChar("oms30_0")

                    SQLQueryLn = "SELECT artcode, kort_pbn, aantal1, bedr1, aantal2, bedr2, aantal3, bedr3, aantal4, bedr4, aantal5, bedrag5, quantity6, price6, quantity7, price7, " & _
                                    " quantity8, price8, quantity9, price9, quantity10, price10, validfrom, validto, linetype FROM staffl with (nolock) WHERE (prijslijst = '" & oDBSql.sChar("prijslijst") & "')"

                    ' Keeps lines that end on or after the start of the period. Together with the
                    ' Totdatum test below, a line valid from A to B is kept when B >= Vandatum and
                    ' A <= Totdatum, which is when its validity overlaps the period. CONVERT style
                    ' 102 reads the text as year.month.day, with midnight appended.
                    If Vandatum <> "" Then
                        SQLQueryLn = SQLQueryLn & " AND (validto >= CONVERT(DATETIME, '" & SqlText(Vandatum) & " 00:00:00', 102) OR validto IS NULL)"
                    End If

                    ' Keeps lines that start on or before the end of the period. Because the time
                    ' part is midnight, a line whose validfrom falls later than midnight on
                    ' Totdatum is excluded.
                    If Totdatum <> "" Then
                        SQLQueryLn = SQLQueryLn & " AND (validfrom <= CONVERT(DATETIME, '" & SqlText(Totdatum) & " 00:00:00', 102) OR validfrom IS NULL)"
                    End If

                    oDBSqlLn = DBQl.ExecuteSQL(SQLQueryLn)
                    If DBQl.ErrorSDKDBQuery = "" Then
                        nCtr1 = 0
                        oDBSqlLn.FetchFirst()

                        Do Until oDBSqlLn.EOF
                            ArtPsData = New ArtPrijsData

                            If oDBSqlLn.nLong("linetype") = 1 Then
                                ArtPsData.artcode = oDBSqlLn.sChar("artcode")
                                ArtPsData.Artikelgroep = ""
                            Else
                                ArtPsData.artcode = ""
                                ArtPsData.Artikelgroep = Mid(oDBSqlLn.sChar("artcode"), 21, 10)

                            End If


                            ArtPsData.Verkoopprijs = GetVkp(oDBSqlLn.sChar("artcode"))

                            ArtPsData.TypeKort = oDBSqlLn.sChar("kort_pbn")
                            ArtPsData.Aantal1 = oDBSqlLn.dDouble("aantal1")
                            ArtPsData.Prijs1 = oDBSqlLn.dDouble("bedr1")
                            ArtPsData.Aantal2 = oDBSqlLn.dDouble("aantal2")
                            ArtPsData.Prijs2 = oDBSqlLn.dDouble("bedr2")
                            ArtPsData.Aantal3 = oDBSqlLn.dDouble("aantal3")
                            ArtPsData.Prijs3 = oDBSqlLn.dDouble("bedr3")
                            ArtPsData.Aantal4 = oDBSqlLn.dDouble("aantal4")
                            ArtPsData.Prijs4 = oDBSqlLn.dDouble("bedr4")
                            ArtPsData.Aantal5 = oDBSqlLn.dDouble("aantal5")
                            ArtPsData.Prijs5 = oDBSqlLn.dDouble("bedrag5")
                            ArtPsData.Aantal6 = oDBSqlLn.dDouble("quantity6")
                            ArtPsData.Prijs6 = oDBSqlLn.dDouble("price6")
                            ArtPsData.Aantal7 = oDBSqlLn.dDouble("quantity7")
                            ArtPsData.Prijs7 = oDBSqlLn.dDouble("price7")
                            ArtPsData.Aantal8 = oDBSqlLn.dDouble("quantity8")
                            ArtPsData.Prijs8 = oDBSqlLn.dDouble("price8")
                            ArtPsData.Aantal9 = oDBSqlLn.dDouble("quantity9")
                            ArtPsData.Prijs9 = oDBSqlLn.dDouble("price9")
                            ArtPsData.Aantal10 = oDBSqlLn.dDouble("quantity10")
                            ArtPsData.Prijs10 = oDBSqlLn.dDouble("price10")

                            If IsDBNull(oDBSqlLn.vVar("validfrom")) Then
                                ArtPsData.Startdatum = CDate("1900-01-01")
                            Else
                                ArtPsData.Startdatum = oDBSqlLn.sDate("validfrom")
                            End If

                            If IsDBNull(oDBSqlLn.vVar("validto")) Then
                                ArtPsData.Einddatum = CDate("2100-12-31")
                            Else
                                ArtPsData.Einddatum = oDBSqlLn.sDate("validto")
                            End If

                            ReDim Preserve ArtPrsList(nCtr1)
                            ArtPrsList(nCtr1) = ArtPsData

                            nCtr1 = nCtr1 + 1
                            oDBSqlLn.FetchNext()
                        Loop
                    End If
                    PrsTData.Arikelen = ArtPrsList

                    ReDim Preserve PrsTDList(nCtr)
                    PrsTDList(nCtr) = PrsTData
                    nCtr = nCtr + 1

                    oDBSql.FetchNext()
                Loop
            End If
        End If
        DBQ = Nothing
        DBQl = Nothing
        ArtPsData = Nothing
        Return PrsTDList
    End Function

    ''' <summary>
    ''' Returns stock per item. With a code, it returns one element for that code even when no such
    ''' item exists, in which case the stock is 0. With an empty code, it returns every item with
    ''' Condition 'A' and Type 'S'. Stock figures come from GetVrd, one query per item. The result
    ''' is Nothing when the connection or the item query fails.
    ''' </summary>
    <WebMethod()> _
    Public Function VoorraadData(ByVal [Article] As String) As VrdData()
        Dim vrddata As New VrdData
        Dim vrddatalist() As VrdData
        Dim DBQVrd As New SDKDBQuery
        Dim vrd As Double
        Dim DBSQL As SDKQuery
        Dim SQLquery As String
        Dim nCtr As Long
        Dim ResultText As String = ""

        Check4Logging()
        LogActie("Ophalen voorraad " & Article & " gestart.", 1, ISNOERROR)

        vrddatalist = Nothing

        vrddata.Artikel = ""
        vrddata.Voorraad = 0


        ResultText = ""
        If Connected(ResultText) Then
            ' The single-item path does not check that the item exists; GetVrd returns 0 for
            ' unknown codes.
            If Article <> "" Then
                nCtr = 0


                vrd = GetVrd(Article)
                vrddata = New VrdData
                vrddata.Artikel = Article
                vrddata.Voorraad = vrd
                ReDim Preserve vrddatalist(nCtr)
                vrddatalist(nCtr) = vrddata
                vrddata = Nothing
            Else
                DBQVrd.InitializeSDKConnection(MyConnection)

                ' Condition 'A' and Type 'S' select the items that are listed when no code is
                ' given.
                SQLquery = "Select itemcode, isstockitem fROM ITEMS With (NOLOCK) WHERE Condition ='A' and Type = 'S'"

                DBSQL = DBQVrd.ExecuteSQL(SQLquery)
                If DBQVrd.ErrorSDKDBQuery = "" Then
                    nCtr = 0
                    DBSQL.FetchFirst()

                    Do Until DBSQL.EOF
                        ' One GetVrd query per item, each through its own SDKDBQuery on the shared
                        ' connection.
                        vrd = GetVrd(DBSQL.sChar("itemcode"))
                        vrddata = New VrdData
                        vrddata.Artikel = DBSQL.sChar("itemcode")
                        vrddata.Voorraad = vrd

                        ReDim Preserve vrddatalist(nCtr)
                        vrddatalist(nCtr) = vrddata
                        vrddata = Nothing
                        nCtr = nCtr + 1

                        DBSQL.FetchNext()
                    Loop
                End If

            End If


        Else
            vrddata = New VrdData
            vrddata.Voorraad = -1
        End If

        DBQVrd = Nothing
        vrddata = Nothing

        Return vrddatalist
    End Function

    ''' <summary>
    ''' Like VoorraadData, but reads stock, shelf stock, quantity in orders and quantity on order
    ''' from the CSSDKSTOCK table through GetVrdVCD. GetVrdVCD returns the three extra figures
    ''' through its ByRef arguments.
    ''' </summary>
    <WebMethod()> _
   Public Function VoorraadDataExtend(ByVal [Article] As String) As VrdDataExtend()
        Dim vrddata As New VrdDataExtend
        Dim vrddatalist() As VrdDataExtend
        Dim DBQVrd As New SDKDBQuery
        Dim vrd As Double
        Dim DBSQL As SDKQuery
        Dim SQLquery As String
        Dim nCtr As Long
        Dim ResultText As String = ""

        Dim Plankvrd As Double
        Dim aantalord, aantalbest As Double

        Check4Logging()
        LogActie("Ophalen voorraadextend " & Article & " gestart.", 1, ISNOERROR)

        vrddatalist = Nothing

        vrddata.Artikel = ""
        vrddata.Voorraad = 0


        ResultText = ""
        If Connected(ResultText) Then
            If Article <> "" Then
                nCtr = 0

                ' Plankvrd, aantalord and aantalbest are filled by GetVrdVCD through ByRef.
                vrd = GetVrdVCD(Article, Plankvrd, aantalord, aantalbest)
                vrddata = New VrdDataExtend
                vrddata.Artikel = Article
                vrddata.Voorraad = vrd
                vrddata.Plank = Plankvrd
                vrddata.Inorder = aantalord
                vrddata.InBestelling = aantalbest
                ReDim Preserve vrddatalist(nCtr)
                vrddatalist(nCtr) = vrddata
                vrddata = Nothing
            Else
                DBQVrd.InitializeSDKConnection(MyConnection)

                SQLquery = "Select itemcode, isstockitem fROM ITEMS With (NOLOCK) WHERE Condition ='A' and Type = 'S'"

                DBSQL = DBQVrd.ExecuteSQL(SQLquery)
                If DBQVrd.ErrorSDKDBQuery = "" Then
                    nCtr = 0
                    DBSQL.FetchFirst()

                    Do Until DBSQL.EOF
                        ' GetVrdVCD resets all three ByRef outputs to 0 before it reads, so values
                        ' from the previous item cannot carry over into this one.
                        vrd = GetVrdVCD(DBSQL.sChar("itemcode"), Plankvrd, aantalord, aantalbest)
                        vrddata = New VrdDataExtend
                        vrddata.Artikel = DBSQL.sChar("itemcode")
                        vrddata.Voorraad = vrd
                        vrddata.Plank = Plankvrd
                        vrddata.Inorder = aantalord
                        vrddata.InBestelling = aantalbest
                        ReDim Preserve vrddatalist(nCtr)
                        vrddatalist(nCtr) = vrddata
                        vrddata = Nothing
                        nCtr = nCtr + 1

                        DBSQL.FetchNext()
                    Loop
                End If

            End If


        Else
            vrddata = New VrdDataExtend
            vrddata.Voorraad = -1
        End If

        DBQVrd = Nothing
        vrddata = Nothing

        Return vrddatalist
    End Function

    ''' <summary>
    ''' Returns a debtor's open sales order lines: orders not yet completed (afgehandld = 0), lines
    ''' of type 'V' or 'T' with nothing delivered yet. An empty Debiteur returns one blank element
    ''' rather than Nothing; a failed or empty query returns Nothing.
    ''' </summary>
    <WebMethod()> _
     Public Function OpenstaandeOrders([Debiteur] As String) As OpenOrderLine()
        Dim OrdData As New OpenOrderLine
        Dim OrdDatas() As OpenOrderLine
        Dim DBQ As New SDKDBQuery
        Dim DBSQL As SDKQuery
        Dim SQLquery As String
        Dim nCtr As Long
        Dim ResultText As String = ""

        Check4Logging()
        LogActie("Ophalen openstaande order voor " & Debiteur & " gestart.", 1, ISNOERROR)

        OrdData.Artikel = ""

        ResultText = ""

        If Connected(ResultText) Then
            ' The blank element lets a caller that passed no debtor still receive a one-element
            ' array.
            If Debiteur = "" Then
                nCtr = 0

                OrdData = New OpenOrderLine
                OrdData.Ordernr = ""
                OrdData.Artikel = ""
                OrdData.Omschrijving = ""
                ReDim Preserve OrdDatas(nCtr)
                OrdDatas(nCtr) = OrdData
                OrdData = Nothing
            Else

                DBQ.InitializeSDKConnection(MyConnection)

                ' Debtor numbers are right-aligned in a six-character field: Right(Space(6) &
                ' "1234", 6) gives two spaces followed by 1234, and a longer code keeps only its
                ' last six characters. The padded value is then escaped by SqlText.
                SQLquery = "SELECT orkrg.ordernr, orkrg.refer, orsrg.artcode, orsrg.oms45, orsrg.esr_aantal, orsrg.prijs_n, orsrg.bdr_ev_ed_val,orkrg.docnumber FROM orkrg WITH (nolock) INNER JOIN orsrg WITH (nolock) " & _
                                     "ON orkrg.ordernr = orsrg.ordernr WHERE (orkrg.afgehandld = 0) AND (orsrg.aant_gelev = 0) AND " & _
                                     "(orsrg.ar_soort = 'V' or orsrg.ar_soort = 'T') AND (orkrg.debnr = '" & SqlText(Right(Space(6) & Debiteur, 6)) & "')"

                DBSQL = DBQ.ExecuteSQL(SQLquery)
                If DBQ.ErrorSDKDBQuery = "" Then
                    nCtr = 0
                    DBSQL.FetchFirst()

                    Do Until DBSQL.EOF
                        OrdData = New OpenOrderLine
                        OrdData.Ordernr = DBSQL.sChar("orkrg.ordernr")
                        ' Referentie takes the docnumber column of the order header.
                        OrdData.Referentie = DBSQL.sChar("orkrg.docnumber")

                        OrdData.Artikel = DBSQL.sChar("orsrg.artcode")
                        OrdData.Omschrijving = DBSQL.sChar("orsrg.oms45")

                        OrdData.Aantal = DBSQL.dDouble("orsrg.esr_aantal")
                        OrdData.PrijsPS = DBSQL.dDouble("orsrg.prijs_n")
                        OrdData.PrijsRegel = DBSQL.dDouble("orsrg.bdr_ev_ed_val")

                        ReDim Preserve OrdDatas(nCtr)
                        OrdDatas(nCtr) = OrdData
                        OrdData = Nothing
                        nCtr = nCtr + 1

                        DBSQL.FetchNext()
                    Loop
                End If
            End If

        Else
            OrdData = New OpenOrderLine
            OrdData.Ordernr = -1
        End If

        DBQ = Nothing
        OrdData = Nothing

        Return OrdDatas
    End Function

    ''' <summary>
    ''' Returns, per item, the summed quantity and amount of a debtor's open sales order lines. Each
    ''' element also has an average unit price, the item's long description when it has one, and the
    ''' quantity already delivered on open orders, taken from Geleverd. An empty Debiteur returns
    ''' one blank element.
    ''' </summary>
    <WebMethod()> _
     Public Function OpenstaandeArtikel([Debiteur] As String) As OpenOrdersArt()
        Dim OrdData As New OpenOrdersArt
        Dim OrdDatas() As OpenOrdersArt
        Dim DBQ As New SDKDBQuery
        Dim DBSQL As SDKQuery
        Dim SQLquery As String
        Dim nCtr As Long
        Dim ResultText As String = ""

        Check4Logging()
        LogActie("Ophalen openstaande artikel voor " & Debiteur & " gestart.", 1, ISNOERROR)

        OrdData.Artikel = ""

        ResultText = ""

        If Connected(ResultText) Then
            If Debiteur = "" Then
                nCtr = 0

                OrdData = New OpenOrdersArt
                OrdData.Artikel = ""
                OrdData.Omschrijving = ""
                ReDim Preserve OrdDatas(nCtr)
                OrdDatas(nCtr) = OrdData
                OrdData = Nothing
                LogActie("Ophalen openstaande artikel voor " & Debiteur & " geen regels.", 1, ISNOERROR)
            Else

                DBQ.InitializeSDKConnection(MyConnection)

                SQLquery = "SELECT orsrg.artcode, orsrg.regel, orsrg.oms45, SUM(orsrg.esr_aantal) AS Aantal, SUM(orsrg.bdr_ev_ed_val) AS Totaal FROM orkrg WITH (nolock) INNER JOIN orsrg WITH (nolock) ON orkrg.ordernr = orsrg.ordernr" & _
                    " WHERE (orkrg.afgehandld = 0) And (orsrg.aant_gelev = 0) And (orkrg.ord_soort = 'V') And (orkrg.debnr = '" & SqlText(Right(Space(6) & Debiteur, 6)) & "') And (orsrg.ar_soort = 'V' or orsrg.ar_soort = 'T') GROUP BY orsrg.artcode, orsrg.regel, orsrg.oms45 ORDER BY orsrg.artcode"

                ' Groups by item code and line description, so an item ordered under two different
                ' descriptions appears twice; ORDER BY artcode sorts the output by item.
                SQLquery = "SELECT orsrg.artcode, orsrg.oms45, SUM(orsrg.esr_aantal) AS Aantal, SUM(orsrg.bdr_ev_ed_val) AS Totaal FROM orkrg WITH (nolock) INNER JOIN orsrg WITH (nolock) ON orkrg.ordernr = orsrg.ordernr" & _
                    " WHERE (orkrg.afgehandld = 0) And (orsrg.aant_gelev = 0) And (orkrg.ord_soort = 'V') And (orkrg.debnr = '" & SqlText(Right(Space(6) & Debiteur, 6)) & "') And (orsrg.ar_soort = 'V' or orsrg.ar_soort = 'T') GROUP BY orsrg.artcode, orsrg.oms45 ORDER BY orsrg.artcode"

                DBSQL = DBQ.ExecuteSQL(SQLquery)
                If DBQ.ErrorSDKDBQuery = "" Then
                    nCtr = 0
                    DBSQL.FetchFirst()

                    Do Until DBSQL.EOF
                        OrdData = New OpenOrdersArt

                        OrdData.Artikel = DBSQL.sChar("orsrg.artcode")
                        OrdData.Omschrijving = DBSQL.sChar("orsrg.oms45")
                        ' GetLongDescr returns Nothing only when the item row is missing or its
                        ' query fails, and the If operator then keeps oms45. An item whose text
                        ' comes back as an empty string is not Nothing, so that empty text
                        ' replaces the line description.
                        OrdData.Omschrijving = If(GetLongDescr(DBSQL.sChar("orsrg.artcode")), OrdData.Omschrijving)

                        OrdData.Aantal = DBSQL.dDouble("Aantal")
                        ' Average price per unit, guarded against division by zero: a Totaal of
                        ' 150 over an Aantal of 4 gives 37.5, and an Aantal of 0 gives 0.
                        OrdData.PrijsPS = If(DBSQL.dDouble("Aantal") = 0, 0, DBSQL.dDouble("Totaal") / DBSQL.dDouble("Aantal"))
                        OrdData.PrijsRegel = DBSQL.dDouble("Totaal")
                        ' Geleverd receives the debtor number already padded to six characters,
                        ' because it uses the value as it is.
                        OrdData.Geleverd = Geleverd(DBSQL.sChar("orsrg.artcode"), Right(Space(6) & Debiteur, 6))
                        ReDim Preserve OrdDatas(nCtr)
                        OrdDatas(nCtr) = OrdData
                        OrdData = Nothing
                        nCtr = nCtr + 1

                        DBSQL.FetchNext()
                    Loop
                    ' nCtr here equals the number of items returned.
                    LogActie("Ophalen openstaande artikel voor " & Debiteur & " " & nCtr & " regels.", 1, ISNOERROR)
                Else
                    LogActie(DBQ.ErrorSDKDBQuery, 1, ISERROR)
                End If
            End If

        Else
            OrdData = New OpenOrdersArt
            OrdData.Artikel = -1
        End If

        DBQ = Nothing
        OrdData = Nothing

        Return OrdDatas
    End Function

    ''' <summary>
    ''' Returns a debtor's invoices built from bank transaction lines (Type 'W', Status not 'V',
    ''' with an entry number), grouped per invoice number. Each invoice carries its amount, the
    ''' amount paid, the earliest due date and header data from frhkrg. A non-empty InvoiceDate
    ''' keeps only invoices dated on or after that day.
    ''' </summary>
    <WebMethod()> _
      Public Function GetInvoices([Debiteur] As String, ByVal InvoiceDate As String) As Facturen()
        Dim Fctr As New Facturen
        Dim Fct() As Facturen
        Dim DBQ As New SDKDBQuery
        Dim DBSQL As SDKQuery
        Dim SQLquery As String
        Dim nCtr As Long
        Dim ResultText As String = ""

        Check4Logging()
        LogActie("Ophalen facturen van debiteur " & Debiteur & " gestart.", 1, ISNOERROR)

        Fctr.Factuurnummer = ""

        ResultText = ""

        If Connected(ResultText) Then
            If Debiteur = "" Then
                nCtr = 0

                Fctr = New Facturen
                Fctr.Factuurnummer = ""
                Fctr.Omschrijving = ""
                ReDim Preserve Fct(nCtr)
                Fct(nCtr) = Fctr
                Fctr = Nothing
            Else

                DBQ.InitializeSDKConnection(MyConnection)

                ' InVoiceAmount sums AmountDC over transaction types K, T and W. ReceiptPaid is
                ' the sum of matched amounts minus the sum over all other types. Example: an
                ' invoice line of type W for 100 and a payment of another type for -100, both
                ' matched, give InVoiceAmount 100 and ReceiptPaid (100 + -100) - (-100) = 100.
                SQLquery = "Select Paid.InvNum, Paid.InVoiceAmount, Paid.ReceiptPaid, Paid.dd, frhkrg.fakdat, frhkrg.refer As Omschrijving, frhkrg.docnumber As Referentie " & _
                           "FROM (SELECT MIN(InvoiceNumber) As InvNum, SUM(Case When W.TransactionType In ('K', 'T', 'W') THEN W.AmountDC ELSE 0 END) AS InVoiceAmount, " & _
                           " SUM(CASE WHEN W.MatchID Is Not NULL THEN W.AmountDC ELSE 0 END) - SUM(Case When W.TransactionType Not In ('K', 'T', 'W')  THEN W.AmountDC ELSE 0 END) AS ReceiptPaid, MIN(DueDate) " & _
                           "AS dd From BankTransactions As W Where (Type = 'W') AND (Status <> 'V') AND (EntryNumber IS NOT NULL) AND (DebtorNumber = '" & SqlText(Right(Space(6) & Debiteur, 6)) & "') GROUP BY InvoiceNumber, " & _
                           "DebtorNumber) As Paid LEFT OUTER Join frhkrg On Paid.InvNum = frhkrg.faknr"
                ' The date test is on the LEFT JOINed frhkrg. Once it is applied, invoices without
                ' a header row drop out, because their NULL fakdat fails the comparison.
                If InvoiceDate <> "" Then
                    SQLquery = SQLquery & " Where (frhkrg.fakdat >= Convert(DateTime, '" & SqlText(InvoiceDate) & " 00:00:00', 102))"
                End If

                ' ORDER BY comes last, after the optional WHERE, so the appended clauses stay in
                ' valid SQL order.
                SQLquery = SQLquery & " ORDER BY Paid.InvNum"
                DBSQL = DBQ.ExecuteSQL(SQLquery)
                If DBQ.ErrorSDKDBQuery = "" Then
                    nCtr = 0
                    DBSQL.FetchFirst()

                    Do Until DBSQL.EOF
                        Fctr = New Facturen
                        Fctr.BetaaldBedrag = DBSQL.dDouble("Paid.ReceiptPaid")
                        ' Debiteurnummer echoes the argument as given, not the padded value used
                        ' in the query.
                        Fctr.Debiteurnummer = Debiteur
                        Fctr.Factuurbedrag = DBSQL.dDouble("Paid.InVoiceAmount")
                        Fctr.Factuurdatum = DBSQL.sDate("frhkrg.fakdat")
                        Fctr.Factuurnummer = DBSQL.sChar("Paid.InvNum")
                        Fctr.Omschrijving = DBSQL.sChar("Omschrijving")
                        Fctr.Referentie = DBSQL.sChar("Referentie")
                        Fctr.Vervaldatum = DBSQL.sDate(" Paid.dd")

                        ReDim Preserve Fct(nCtr)
                        Fct(nCtr) = Fctr
                        Fctr = Nothing
                        nCtr = nCtr + 1

                        DBSQL.FetchNext()
                    Loop
                Else
                    LogActie(DBQ.ErrorSDKDBQuery, 1, ISERROR)
                End If
            End If

        Else
            Fctr = New Facturen
            Fctr.Factuurnummer = -1
        End If

        DBQ = Nothing
        Fctr = Nothing

        Return Fct
    End Function

    ''' <summary>
    ''' Returns one invoice document. The number is right-aligned in eight characters, so "123"
    ''' becomes five spaces followed by 123. For each matching frhkrg row, the DocAttachmentID is
    ''' used to fetch the stored file and its name through GetInvoiceData. An empty InvoiceNumber
    ''' returns one blank element.
    ''' </summary>
    <WebMethod()> _
 Public Function GetInvoice([InvoiceNumber] As String) As FactuurData()
        Dim Fctr As New FactuurData
        Dim Fct() As FactuurData
        Dim DBQ As New SDKDBQuery
        Dim DBSQL As SDKQuery
        Dim SQLquery As String
        Dim fName As String = ""
        Dim nCtr As Long
        Dim ResultText As String = ""

        Check4Logging()
        LogActie("Ophalen factuur " & InvoiceNumber & " gestart.", 1, ISNOERROR)

        Fctr.Factuurnummer = ""

        ResultText = ""

        If Connected(ResultText) Then
            If InvoiceNumber = "" Then
                nCtr = 0

                Fctr = New FactuurData
                Fctr.Debiteurnummer = ""
                Fctr.Factuurnummer = ""
                Fctr.Filenaam = ""
                Fctr.Factuur = Nothing
                ReDim Preserve Fct(nCtr)
                Fct(nCtr) = Fctr
                Fctr = Nothing
            Else

                DBQ.InitializeSDKConnection(MyConnection)

                SQLquery = "SELECT faknr, debnr, fakdebnr, DocAttachmentID FROM frhkrg WHERE (faknr = '" & SqlText(Right(Space(8) & InvoiceNumber, 8)) & "')"

                DBSQL = DBQ.ExecuteSQL(SQLquery)
                If DBQ.ErrorSDKDBQuery = "" Then
                    nCtr = 0
                    DBSQL.FetchFirst()

                    Do Until DBSQL.EOF
                        Fctr = New FactuurData
                        Fctr.Debiteurnummer = DBSQL.sChar("debnr")
                        Fctr.Factuurnummer = DBSQL.sChar("faknr")

                        ' fName is filled ByRef by GetInvoiceData when the attachment row exists.
                        ' Factuur is Nothing when the document is missing or the read failed.
                        Fctr.Factuur = GetInvoiceData(DBSQL.sChar("DocAttachmentID"), fName)
                        Fctr.Filenaam = fName

                        ReDim Preserve Fct(nCtr)
                        Fct(nCtr) = Fctr
                        Fctr = Nothing
                        nCtr = nCtr + 1

                        DBSQL.FetchNext()
                    Loop
                Else
                    LogActie(DBQ.ErrorSDKDBQuery, 1, ISERROR)
                End If
            End If

        Else
            Fctr = New FactuurData
            Fctr.Factuurnummer = -1
        End If

        DBQ = Nothing
        Fctr = Nothing

        Return Fct
    End Function

    ''' <summary>
    ''' Reads a document and its filename from BacoDiscussions by ID, using a parameterised ADO.NET
    ''' command on the named connection string from configuration. Returns Nothing for a missing
    ''' row, a NULL document or any exception, which is logged. fname is written only when a row is
    ''' found.
    ''' </summary>
    Private Function GetInvoiceData(ByVal BacoID As String, ByRef fname As String) As Byte()
        Dim ConS As String

        Dim myConnection As New SqlConnection
        Dim myCommand As New SqlCommand
        Dim myReader As SqlDataReader
        Dim Inv() As Byte

        Try
            Inv = Nothing

            ConS = System.Configuration.ConfigurationManager.ConnectionStrings("Globe").ConnectionString
            myConnection.ConnectionString = ConS
            myConnection.Open()

            myCommand.Connection = myConnection
            myCommand.CommandText = "SELECT ID, [Document] AS doc, Filename FROM BacoDiscussions WHERE (ID = @BacoID)"
            myCommand.Parameters.AddWithValue("BacoID", BacoID)

            myReader = myCommand.ExecuteReader()
            If myReader.Read Then
                fname = myReader("Filename")
                ' As in GetPictureData, the If operator maps a NULL document to Nothing.
                Inv = If(IsDBNull(myReader("doc")), Nothing, myReader("doc"))
            End If
            myReader.Close()

        Catch ex As Exception
            LogActie(ex.Message, ISRAPPORTLINE, ISERROR)
            Inv = Nothing
        Finally
            ' Finally closes the connection on every path, including exceptions thrown before or
            ' during the read.
            myConnection.Close()
        End Try

        myCommand = Nothing
        myConnection = Nothing
        Return Inv
    End Function

    ''' <summary>
    ''' Returns one debtor's open sales order lines for one item, with order number, order date,
    ''' document number, delivery method description, quantity and amount. The INNER JOIN with
    ''' ordlev leaves out orders whose delivery method has no ordlev row. An empty Debiteur returns
    ''' one blank element.
    ''' </summary>
    <WebMethod()> _
    Public Function OpenstaandeOrdersArtikel([Debiteur] As String, ByVal [Artikel] As String) As OpenOrdersVoorArt()
        Dim OrdData As New OpenOrdersVoorArt
        Dim OrdDatas() As OpenOrdersVoorArt
        Dim DBQ As New SDKDBQuery
        Dim DBSQL As SDKQuery
        Dim SQLquery As String
        Dim nCtr As Long
        Dim ResultText As String = ""

        Check4Logging()
        LogActie("Ophalen openstaande artikel voor " & Debiteur & " en artikel " & Artikel & " gestart.", 1, ISNOERROR)

        OrdData.Ordernr = ""

        ResultText = ""

        If Connected(ResultText) Then
            If Debiteur = "" Then
                nCtr = 0

                OrdData = New OpenOrdersVoorArt
                OrdData.Ordernr = ""
                OrdData.Referentie = ""
                ReDim Preserve OrdDatas(nCtr)
                OrdDatas(nCtr) = OrdData
                OrdData = Nothing
                LogActie("Ophalen openstaande artikel voor " & Debiteur & " Geen regels gevonden.", 1, ISNOERROR)
            Else

                DBQ.InitializeSDKConnection(MyConnection)

                SQLquery = "Select orkrg.ordernr, orkrg.orddat, orkrg.refer,orkrg.docnumber, ordlev.oms40_0, orsrg.esr_aantal, " & _
                           "orsrg.bdr_ev_ed_val From orkrg With (nolock) INNER Join orsrg With (nolock) On orkrg.ordernr = orsrg.ordernr " & _
                           "INNER Join ordlev With (nolock) On orkrg.levwijze = ordlev.levwijze Where (orkrg.afgehandld = 0) And (orsrg.aant_gelev = 0) " & _
                           "And (orkrg.ord_soort = 'V') And (orsrg.ar_soort = 'V' or orsrg.ar_soort = 'T') AND (orkrg.debnr = '" & SqlText(Right(Space(6) & Debiteur, 6)) & _
                           "') AND (orsrg.artcode = '" & SqlText(Artikel) & "') ORDER BY orkrg.ordernr "

                DBSQL = DBQ.ExecuteSQL(SQLquery)
                If DBQ.ErrorSDKDBQuery = "" Then
                    nCtr = 0
                    DBSQL.FetchFirst()

                    Do Until DBSQL.EOF
                        OrdData = New OpenOrdersVoorArt
                        OrdData.Ordernr = DBSQL.sChar("orkrg.ordernr")
                        ' The explicit format string makes the date text day-month-year with
                        ' leading zeros and dashes, whatever the server culture.
                        OrdData.Orddat = Format(DBSQL.sDate("orkrg.orddat"), "dd-MM-yyyy")
                        OrdData.Referentie = DBSQL.sChar("orkrg.docnumber")

                        OrdData.Leverwijze = DBSQL.sChar("ordlev.oms40_0")

                        OrdData.Aantal = DBSQL.dDouble("orsrg.esr_aantal")
                        OrdData.Bedrag = DBSQL.dDouble("orsrg.bdr_ev_ed_val")

                        ReDim Preserve OrdDatas(nCtr)
                        OrdDatas(nCtr) = OrdData
                        OrdData = Nothing
                        nCtr = nCtr + 1

                        DBSQL.FetchNext()
                    Loop
                    LogActie("Ophalen openstaande artikel voor " & Debiteur & " " & nCtr & " regels gevonden.", 1, ISNOERROR)
                Else
                    LogActie(DBQ.ErrorSDKDBQuery, 1, ISERROR)
                End If
            End If

        Else
            OrdData = New OpenOrdersVoorArt
            OrdData.Ordernr = -1
        End If

        DBQ = Nothing
        OrdData = Nothing

        Return OrdDatas
    End Function

    ''' <summary>
    ''' Reports one order's status as "Ja"/"Nee" texts. It is authorised when fiattering is "J",
    ''' confirmed when ordbv_afgd is 1, delivered when pakbon_afg is 1, and invoiced when
    ''' GetFaktStat finds an invoice with that order number. The order number is right-aligned in
    ''' eight characters for the lookup.
    ''' </summary>
    <WebMethod()> _
     Public Function StatusOrder([Ordernummer] As String) As OrderStatus()
        Dim StatusO As New OrderStatus
        Dim StatusOs() As OrderStatus
        Dim DBQ As New SDKDBQuery
        Dim DBSQL As SDKQuery
        Dim SQLquery As String
        Dim nCtr As Long
        Dim ResultText As String = ""

        Check4Logging()
        LogActie("Ophalen orderstatus voor " & Ordernummer & " gestart.", 1, ISNOERROR)

        StatusO.Ordernr = ""

        ResultText = ""

        If Connected(ResultText) Then
            If Ordernummer = "" Then
                nCtr = 0

                StatusO = New OrderStatus
                StatusO.Ordernr = ""

                ReDim Preserve StatusOs(nCtr)
                StatusOs(nCtr) = StatusO
                StatusO = Nothing
                LogActie("Ophalen orderstatus " & Ordernummer & " Geen regels gevonden.", 1, ISNOERROR)
            Else

                DBQ.InitializeSDKConnection(MyConnection)

                SQLquery = "SELECT ordernr, fiattering, ordbv_afgd, pakbon_afg FROM orkrg WITH (nolock) WHERE (ordernr = '" & SqlText(Right(Space(8) & Ordernummer, 8)) & "')"

                DBSQL = DBQ.ExecuteSQL(SQLquery)
                If DBQ.ErrorSDKDBQuery = "" Then
                    nCtr = 0
                    DBSQL.FetchFirst()

                    Do Until DBSQL.EOF
                        StatusO = New OrderStatus
                        StatusO.Ordernr = DBSQL.sChar("ordernr")

                        If DBSQL.sChar("fiattering") = "J" Then
                            StatusO.Gefiatteerd = "Ja"
                        Else
                            StatusO.Gefiatteerd = "Nee"
                        End If

                        ' nLong returns a number, and VB compares it with the string "1" as a
                        ' number.
                        If DBSQL.nLong("ordbv_afgd") = "1" Then
                            StatusO.Bevestigd = "Ja"
                        Else
                            StatusO.Bevestigd = "Nee"
                        End If

                        If DBSQL.nLong("pakbon_afg") = "1" Then
                            StatusO.Geleverd = "Ja"
                        Else
                            StatusO.Geleverd = "Nee"
                        End If

                        ' GetFaktStat receives the unpadded number and pads it itself.
                        StatusO.Gefactureerd = GetFaktStat(Ordernummer)

                        ReDim Preserve StatusOs(nCtr)
                        StatusOs(nCtr) = StatusO
                        StatusO = Nothing
                        nCtr = nCtr + 1

                        DBSQL.FetchNext()
                    Loop
                    LogActie("Ophalen orderstatus voor " & Ordernummer & " " & nCtr & " regels gevonden.", 1, ISNOERROR)
                Else
                    LogActie(DBQ.ErrorSDKDBQuery, 1, ISERROR)
                End If
            End If

        Else
            StatusO = New OrderStatus
            StatusO.Ordernr = -1
        End If

        DBQ = Nothing
        StatusO = Nothing

        Return StatusOs
    End Function

    ''' <summary>
    ''' Creates a sales order from a header and its lines: connects, calls CreateOrder, and
    ''' disconnects explicitly before returning. On success, Message is "ALL_OK" and Ordernummer
    ''' holds the new order number. Otherwise Message holds the connection or validation error and
    ''' Ordernummer is empty.
    ''' </summary>
    <WebMethod()> _
    Public Function PostOrder(ByVal SOH As OrderKop, ByVal SOL() As OrderRegel) As OrderResponse
        Check4Logging()

        LogActie("Verwerking van order gestart.", 1, ISNOERROR)

        Dim result As String = ""
        Dim response As New OrderResponse

        response.Ordernummer = ""
        response.Message = ""

        If Connected(result) Then
            ' CurOrdNum is read only after CreateOrder returned True, when it holds the number of
            ' the order just written.
            If CreateOrder(SOH, SOL, result) Then
                response.Message = "ALL_OK"
                response.Ordernummer = CurOrdNum

                LogActie("Order voor debiteur '" & curdeb & "' referentie '" & SOH.Referentie & "' is aangemaaktmet ordernummer '" & CurOrdNum & "'.'", 3, ISNOERROR)
            Else
                LogActie(result, 3, ISERROR)
                response.Message = result
                response.Ordernummer = ""
            End If

            ' Disconnecting here and clearing both fields means Dispose finds MyConnection set to
            ' Nothing and does not disconnect again.
            MyConnect.Disconnect(MyConnection)

            MyConnection = Nothing
            MyConnect = Nothing

            LogActie("Verbinding met Globe verbroken.", 2, ISNOERROR)
        Else
            LogActie(result, 2, ISERROR)
            response.Message = result
            response.Ordernummer = ""
        End If

        LogActie("Verwerking van order voltooid.", 1, ISNOERROR)

        Return response
    End Function

    ''' <summary>
    ''' Builds the order through the SDK order component in a fixed sequence: CreateComponent,
    ''' AddRecord and header fields, ValidateHeader; then for each line AddNewLine, line fields and
    ''' ValidateLine; then ValidateRecord, WriteRecord, notes, the order number, and optional
    ''' authorisation. Every step returns an SDKErrorType, and any ErrNr other than 1000 stops the
    ''' sequence and puts a message with the first detail line into ResultMessage. Returns True only
    ''' when WriteRecord succeeded and the later steps did not throw.
    ''' </summary>
    Private Function CreateOrder(ByVal SOH As OrderKop, ByVal SOL() As OrderRegel, ByRef ResultMessage As String) As Boolean
        Dim MyOrder As New CSSDKOrder.SDKSalesOrder
        Dim MyError As SDKErrorType
        Dim MyErrors() As String
        Dim i As Integer
        ' BackOrderDagen is the number of days added to today for lines flagged NoStock; a missing
        ' key gives 0, which selects the fixed far-future date instead. The value stays an Object,
        ' so it is converted late-bound in the comparison and in AddDays.
        Dim BO As Object = ConfigurationManager.AppSettings("BackOrderDagen")

        If BO Is Nothing Then
            BO = 0
        End If

        CreateOrder = False

        Try
            LogActie("Kop " & SOH.Referentie & "-" & SOH.Debiteurnummer, 3, ISNOERROR)
            MyError = MyOrder.CreateComponent(MyConnection)
            ' ErrNr 1000 is the only code treated as success. On any other code the component is
            ' not released here, and the error description becomes the message.
            If MyError.ErrNr = 1000 Then
                MyOrder.AddRecord()
                With MyOrder.HeaderData
                    .OrderDebtor = SOH.Debiteurnummer
                    ' An empty reference is replaced by "-". Len(Nothing) is 0 in VB, so a missing
                    ' reference gets the same treatment.
                    If Len(SOH.Referentie) = 0 Then
                        .YourReference = "-"
                    Else
                        .YourReference = SOH.Referentie
                    End If
                    If Len(SOH.Leverwijze) <> 0 Then
                        .ShippingVia = SOH.Leverwijze
                    End If
                    ' The header delivery date is today in yyyy-MM-dd form; each line sets its own
                    ' delivery date below.
                    .DeliveryDate = Format(Now, "yyyy-MM-dd")
                    .Reference = "WEBORDER"
                    ' Two custom fields are filled from the debtor record, each through its own
                    ' query: the first character of Category_01 and the debtor's DeliveryMethod.
                    .CustomField("TranspasStatus") = GetCatCmp(SOH.Debiteurnummer)
                    .CustomField("Leverwijze") = GetDelMet(SOH.Debiteurnummer)
                End With

                MyError = MyOrder.ValidateHeader(MyErrors)
                If MyError.ErrNr = 1000 Then
                    ' UBound of a zero-length array is -1, so an order without lines skips the
                    ' loop and goes straight to ValidateRecord. A line array of Nothing makes
                    ' UBound throw, and the Catch turns that into ResultMessage.
                    For i = 0 To UBound(SOL)
                        LogActie("Regel " & SOL(i).Artikel & "-" & SOL(i).Aantal & "-" & SOL(i).VplVariantArtikel & "-" & SOL(i).NoStock, 3, ISNOERROR)

                        MyOrder.AddNewLine()
                        With MyOrder.LineData
                            .Itemcode = SOL(i).Artikel
                            .Quantity = SOL(i).Aantal
                            ' The caller's price is set only when PrijsInOrderRegel is "1";
                            ' otherwise this code leaves Price unset.
                            If ConfigurationManager.AppSettings("PrijsInOrderRegel") = "1" Then
                                .Price = SOL(i).Prijs
                            End If

                            If Len(SOL(i).Instructie) <> 0 Then
                                .Instruction = SOL(i).Instructie
                            End If

                            ' A VplVariantArtikel of 1 makes the line free: net price 0 and 100
                            ' percent discount.
                            If SOL(i).VplVariantArtikel = 1 Then
                                .NetPrice = 0
                                .DiscountPercentage = 100
                            End If

                            ' NoStock = 1 sets a back-order delivery date. With BackOrderDagen 14
                            ' it is today plus 14 days in yyyy-MM-dd form, and with 0 or no
                            ' setting it is a fixed far-future date. All other lines are due
                            ' today.
                            If SOL(i).NoStock = 1 Then
                                If BO = 0 Then
                                    .DeliveryDate = "2299-12-31"
                                Else
                                    .DeliveryDate = Format(Now.AddDays(BO), "yyyy-MM-dd")
                                End If

                            Else
                                .DeliveryDate = Format(Now, "yyyy-MM-dd")
                            End If

                        End With

                        MyError = MyOrder.ValidateLine(MyErrors)
                        If MyError.ErrNr <> 1000 Then
                            ' The first failing line stops the loop. i + 1 reports its position
                            ' counting from 1, so the third element of SOL is reported as
                            ' orderregel 3.
                            ResultMessage = "Fout bij het valideren van de orderregel " & i + 1 & ": '" & MyError.ErrDescr & "; " & MyErrors(0)
                            Exit For
                        End If

                    Next i

                    ' MyError still holds the last line's result here, or the header result when
                    ' there were no lines, so the record is validated only when every line passed.
                    If MyError.ErrNr = 1000 Then
                        MyError = MyOrder.ValidateRecord(MyErrors)
                        If MyError.ErrNr = 1000 Then
                            ' WriteRecord stores the order, and only after that is
                            ' SalesOrderNumber read from the header.
                            MyError = MyOrder.WriteRecord(MyErrors)
                            If MyError.ErrNr = 1000 Then
                                ' Notes are added after the write, and only when Opmerkingen is
                                ' not empty.
                                If SOH.Opmerkingen <> "" Then
                                    MyOrder.AddNotes(SOH.Opmerkingen)
                                End If

                                CurOrdNum = MyOrder.HeaderData.SalesOrderNumber
                                ' With FiatOrder set to "1", the new order is authorised right
                                ' away. FiatOrder only logs its failures, so they do not change
                                ' the return value.
                                If ConfigurationManager.AppSettings("FiatOrder") = "1" Then
                                    FiatOrder(CurOrdNum)
                                End If
                                CreateOrder = True
                            Else
                                ResultMessage = "Fout bij het schrijven van de order: '" & MyError.ErrDescr & "; " & MyErrors(0)
                            End If
                        Else
                            ResultMessage = "Fout bij het valideren van de order: '" & MyError.ErrDescr & "; " & MyErrors(0)
                        End If
                    End If

                Else
                    ResultMessage = "Fout bij het valideren van de orderkopregel: '" & MyError.ErrDescr & "; " & MyErrors(0)
                End If

                ' Reached after every validation outcome once the component was created, so the
                ' component is released on success and on failure alike.
                MyOrder.ReleaseComponent()
            Else
                ResultMessage = "Fout bij het aanmaken van het ordercomponent: '" & MyError.ErrDescr & "'"
            End If

        Catch e As Exception
            ' Any exception becomes the returned message; CreateOrder keeps the False assigned at
            ' the start, and the component is released.
            ResultMessage = e.Message
            MyOrder.ReleaseComponent()
        End Try
    End Function

    ''' <summary>
    ''' Opens the SDK connection for this request. SQLServer and Administratie are read from
    ''' appSettings, and a missing key throws from GetValue. If either value is empty, the method
    ''' returns False with a message naming both. Otherwise a new SDKConnect connects MyConnection,
    ''' and only a return value of 1000 counts as connected.
    ''' </summary>
    Private Function Connected(ByRef ResultMessage As String) As Boolean
        Dim SQLSrv As String = ""
        Dim Admn As String = ""
        Connected = False

        Dim SettingsReader As New AppSettingsReader

        SQLSrv = SettingsReader.GetValue("SQLServer", (SQLSrv.GetType))
        Admn = SettingsReader.GetValue("Administratie", (Admn.GetType))
        SettingsReader = Nothing

        ' Or evaluates both sides, which is harmless here because Len only measures the strings.
        If Len(SQLSrv) = 0 Or Len(Admn) = 0 Then
            ResultMessage = "Connection to Globe failed. Current settings: " & SQLSrv & "/" & Admn & ". Check appsettings in web.config"
        Else
            LogActie("Voor Sdk Connect (" & SQLSrv & "/" & Admn & ") gerealiseerd.", 2, ISNOERROR)
            MyConnect = New SDKConnect
            LogActie("Na Sdk Connect (" & SQLSrv & "/" & Admn & ") gerealiseerd.", 2, ISNOERROR)
            ' MyReturn is a String, and VB converts it to a number for the comparison with 1000 on
            ' the next line.
            Dim MyReturn As String = MyConnect.ConnectDirect(SQLSrv, Admn, MyConnection)
            If MyReturn = 1000 Then
                LogActie("Verbinding met Globe (" & SQLSrv & "/" & Admn & ") gerealiseerd.", 2, ISNOERROR)

                Connected = True
                ResultMessage = "Verbinding met Globe (" & SQLSrv & "/" & Admn & ") gerealiseerd."
            Else
                ResultMessage = "Error connecting to " & SQLSrv & "/" & Admn & ". Code: " & MyReturn.ToString
            End If
        End If
    End Function

    ''' <summary>
    ''' Looks up an existing sales order by document number. When one is found, it stores that order
    ''' number in CurOrdNum and returns True; if several orders share the reference, only the first
    ''' row is read.
    ''' </summary>
    Private Function CheckOrd(ByRef Referentie As String) As Boolean
        CheckOrd = False

        Dim DBQ As New SDKDBQuery
        DBQ.InitializeSDKConnection(MyConnection)
        Dim SQLquery As String
        Dim DBSQL As SDKQuery

        SQLquery = "SELECT ordernr FROM orkrg with (nolock) WHERE (docnumber = '" & SqlText(Referentie) & "')"

        DBSQL = DBQ.ExecuteSQL(SQLquery)
        If DBQ.ErrorSDKDBQuery = "" Then
            DBSQL.FetchFirst()
            If DBSQL.RecordCount > 0 Then
                CurOrdNum = DBSQL.sChar("ordernr")
                CheckOrd = True
            Else
                CheckOrd = False
            End If
        Else
            CheckOrd = False
            LogActie("Controleren order--" & DBQ.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQ = Nothing
    End Function

    ''' <summary>
    ''' Returns the company name for a debtor number, right-aligned to six characters as in the
    ''' other debtor queries. Returns an empty string when no company matches or the query fails.
    ''' </summary>
    Private Function GetName(ByRef Debiteur As String) As String
        Dim DBQ As New SDKDBQuery
        Dim SQLquery As String
        Dim DBSQL As SDKQuery

        GetName = ""

        DBQ.InitializeSDKConnection(MyConnection)

        SQLquery = "SELECT cmp_name FROM cicmpy with (nolock) WHERE (debnr = '" & SqlText(Right(Space(6) & Debiteur, 6)) & "')"

        DBSQL = DBQ.ExecuteSQL(SQLquery)
        If DBQ.ErrorSDKDBQuery = "" Then
            DBSQL.FetchFirst()
            If DBSQL.RecordCount > 0 Then
                GetName = DBSQL.sChar("cmp_name")
            Else
                GetName = ""
            End If
        Else
            GetName = ""
            LogActie("Opehalen debnaam--" & DBQ.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQ = Nothing
    End Function

    ''' <summary>
    ''' True only when the item exists and IsStockItem is 1; an unknown item or a failed query gives
    ''' False.
    ''' </summary>
    Private Function StockItem(ByRef Artikel As String) As Boolean
        Dim DBQ As New SDKDBQuery
        Dim SQLquery As String
        Dim DBSQL As SDKQuery

        StockItem = False

        DBQ.InitializeSDKConnection(MyConnection)

        SQLquery = "SELECT IsStockItem FROM items with (nolock) WHERE (itemcode = '" & SqlText(Artikel) & "')"

        DBSQL = DBQ.ExecuteSQL(SQLquery)
        If DBQ.ErrorSDKDBQuery = "" Then
            DBSQL.FetchFirst()
            If DBSQL.RecordCount > 0 Then
                If DBSQL.nLong("IsStockItem") = 1 Then
                    StockItem = True
                End If

            End If
        Else
            LogActie("StockItem--" & DBQ.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQ = Nothing
    End Function

    ''' <summary>
    ''' Returns the description of an item assortment, or an empty string when the code is unknown
    ''' or the query fails.
    ''' </summary>
    Private Function GetArtGrpOms(ByRef ArtGroep As String) As String
        Dim DBQ As New SDKDBQuery
        Dim SQLquery As String
        Dim DBSQL As SDKQuery

        GetArtGrpOms = ""

        DBQ.InitializeSDKConnection(MyConnection)

        SQLquery = "SELECT Description FROM ItemAssortment WITH (nolock) WHERE (Assortment = '" & SqlText(ArtGroep) & "')"

        DBSQL = DBQ.ExecuteSQL(SQLquery)
        If DBQ.ErrorSDKDBQuery = "" Then
            DBSQL.FetchFirst()
            If DBSQL.RecordCount > 0 Then
                GetArtGrpOms = DBSQL.sChar("Description")

            End If
        Else
            LogActie("GetArtGrpOms--" & DBQ.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQ = Nothing
    End Function

    ''' <summary>
    ''' Returns the item's UserYesNo_05 value as a Long, or 0 when the item is unknown or the query
    ''' fails.
    ''' </summary>
    Private Function StockControl(ByRef Artikel As String) As Long
        Dim DBQ As New SDKDBQuery
        Dim SQLquery As String
        Dim DBSQL As SDKQuery

        StockControl = 0

        DBQ.InitializeSDKConnection(MyConnection)

        SQLquery = "Select UserYesNo_05 FROM items With (nolock) WHERE (itemcode = '" & SqlText(Artikel) & "')"

        DBSQL = DBQ.ExecuteSQL(SQLquery)
        If DBQ.ErrorSDKDBQuery = "" Then
            DBSQL.FetchFirst()
            If DBSQL.RecordCount > 0 Then
                StockControl = DBSQL.nLong("UserYesNo_05")

            End If
        Else
            LogActie("Stockcontrol--" & DBQ.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQ = Nothing
    End Function

    ''' <summary>
    ''' True only when an itemrelations row links HArtikel to SArtikel with Type 100; only the first
    ''' matching row is checked.
    ''' </summary>
    Private Function VerplVarArt(ByRef HArtikel As String, ByRef SArtikel As String) As Boolean
        Dim DBQ As New SDKDBQuery
        Dim SQLquery As String
        Dim DBSQL As SDKQuery

        VerplVarArt = False

        DBQ.InitializeSDKConnection(MyConnection)

        SQLquery = "SELECT Type FROM itemrelations with (nolock) WHERE (itemcode = '" & SqlText(HArtikel) & "' and itemcoderelated = '" & SqlText(SArtikel) & "')"

        DBSQL = DBQ.ExecuteSQL(SQLquery)
        If DBQ.ErrorSDKDBQuery = "" Then
            DBSQL.FetchFirst()
            If DBSQL.RecordCount > 0 Then
                If DBSQL.nLong("Type") = 100 Then VerplVarArt = True
            End If
        Else
            LogActie("Verplichte variant--" & DBQ.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQ = Nothing
    End Function

    ''' <summary>
    ''' Returns the item's TextDescription, with ISNULL turning a NULL text into an empty string.
    ''' The result is Nothing only when the item row is missing or the query fails, which is what
    ''' lets OpenstaandeArtikel fall back to the line description with the If operator.
    ''' </summary>
    Private Function GetLongDescr(ByVal Artikel As String) As String
        Dim DBQ As New SDKDBQuery
        Dim SQLquery As String
        Dim DBSQL As SDKQuery

        GetLongDescr = Nothing

        DBQ.InitializeSDKConnection(MyConnection)

        SQLquery = "SELECT ISNULL(TextDescription, '') AS TD " & _
                    " FROM Items WITH (nolock) WHERE (ItemCode = '" & SqlText(Artikel) & "')"

        DBSQL = DBQ.ExecuteSQL(SQLquery)
        If DBQ.ErrorSDKDBQuery = "" Then
            DBSQL.FetchFirst()
            If DBSQL.RecordCount > 0 Then
                GetLongDescr = DBSQL.sChar("TD")
            End If
        Else
            LogActie("GetLongDescr--" & DBQ.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQ = Nothing
    End Function

    ''' <summary>
    ''' Returns "Ja" when at least one frhkrg invoice header carries the order number, padded to
    ''' eight characters. Returns "Nee" otherwise, including when the query fails.
    ''' </summary>
    Private Function GetFaktStat(ByVal Ordernummer As String) As String
        Dim DBQ As New SDKDBQuery
        Dim SQLquery As String
        Dim DBSQL As SDKQuery

        GetFaktStat = "Nee"

        DBQ.InitializeSDKConnection(MyConnection)

        SQLquery = "SELECT faknr FROM frhkrg WITH (nolock) WHERE (ordernr = '" & SqlText(Right(Space(8) & Ordernummer, 8)) & "')"

        DBSQL = DBQ.ExecuteSQL(SQLquery)
        If DBQ.ErrorSDKDBQuery = "" Then
            DBSQL.FetchFirst()
            If DBSQL.RecordCount > 0 Then
                GetFaktStat = "Ja"
            End If
        Else
            LogActie("GetLongDescr--" & DBQ.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQ = Nothing
    End Function

    ''' <summary>
    ''' Reads LogBestandsnaam on every call and turns logging on only when the setting is non-empty.
    ''' A question mark in the name is replaced by a space, a yyyy-MM-dd HHmmss timestamp, an
    ''' underscore and a random six-digit number, so "svc?.log" becomes "svc " + timestamp + "_" +
    ''' digits + ".log" and each call writes its own file.
    ''' </summary>
    Private Sub Check4Logging()
        Dim rnd As New Random(System.DateTime.Now.Millisecond)
        Dim SettingsReader As New AppSettingsReader

        LogFile = SettingsReader.GetValue("LogBestandsnaam", (LogFile.GetType))
        SettingsReader = Nothing

        If Len(LogFile) <> 0 Then
            Dim posit As Long

            posit = InStr(LogFile, "?")
            If posit > 0 Then
                ' Only the first question mark is replaced, and the text after it is kept. Because
                ' the upper bound of Random.Next is exclusive, rnd.Next(100000, 999999) yields a
                ' value from 100000 to 999998.
                LogFile = Mid(LogFile, 1, posit - 1) & " " & Format(Now, "yyyy-MM-dd HHmmss") & "_" & rnd.Next(100000, 999999) & Mid(LogFile, posit + 1, Len(LogFile) - posit + 1)
            End If
            LogActies = True
        Else
            LogActies = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the first character of the debtor's Category_01, or an empty string when
    ''' initialisation or the query fails. The label is a common exit that only releases the query
    ''' object.
    ''' </summary>
    Private Function GetCatCmp(ByVal Debiteur As String) As String
        Dim DBQ As New SDKDBQuery
        Dim DBSQL As SDKQuery
        Dim SQLquery As String

        GetCatCmp = ""

        DBQ.InitializeSDKConnection(MyConnection)
        If DBQ.ErrorSDKDBQuery <> "" Then
            LogActie("Initialize went wrong", 1, ISERROR)
            GoTo ErrorHandler
        End If

        SQLquery = "Select Category_01 From cicmpy With (nolock) WHERE (debnr = '" & SqlText(Right(Space(6) & Debiteur, 6)) & "')"

        DBSQL = DBQ.ExecuteSQL(SQLquery)
        If DBQ.ErrorSDKDBQuery = "" Then
            DBSQL.FetchFirst()
            ' Left on a string shorter than one character returns it unchanged, so an empty
            ' category gives an empty result.
            GetCatCmp = Left(DBSQL.sChar("Category_01"), 1)
        Else
            LogActie(DBQ.ErrorSDKDBQuery, 1, ISERROR)
            GoTo ErrorHandler
        End If
ErrorHandler:
        DBQ = Nothing

    End Function

    ''' <summary>
    ''' Returns the debtor's DeliveryMethod, or an empty string when initialisation or the query
    ''' fails; CreateOrder stores it in the order's Leverwijze custom field.
    ''' </summary>
    Private Function GetDelMet(ByVal Debiteur As String) As String
        Dim DBQ As New SDKDBQuery
        Dim DBSQL As SDKQuery
        Dim SQLquery As String

        GetDelMet = ""

        DBQ.InitializeSDKConnection(MyConnection)
        If DBQ.ErrorSDKDBQuery <> "" Then
            LogActie("Initialize went wrong", 1, ISERROR)
            GoTo ErrorHandler
        End If

        SQLquery = "SELECT DeliveryMethod From cicmpy with (nolock) WHERE (debnr = '" & SqlText(Right(Space(6) & Debiteur, 6)) & "')"

        DBSQL = DBQ.ExecuteSQL(SQLquery)
        If DBQ.ErrorSDKDBQuery = "" Then
            DBSQL.FetchFirst()
            GetDelMet = DBSQL.sChar("DeliveryMethod")
        Else
            LogActie(DBQ.ErrorSDKDBQuery, 1, ISERROR)
            GoTo ErrorHandler
        End If
ErrorHandler:
        DBQ = Nothing
    End Function

    ''' <summary>
    ''' Authorises a written sales order through the process component: Prepare and then Process
    ''' must both return True. Failures are only logged, with the first error message. Terminate
    ''' runs on every path that returns normally, and the type is written with its full namespace
    ''' because CSSDKOrder also has an SDKSalesOrder.
    ''' </summary>
    Private Sub FiatOrder(ByVal Ordernr As String)
        Dim MySalesOrder As New CSSDKFuncProcess.SDKSalesOrder
        MySalesOrder.Initialize(MyConnection)
        With MySalesOrder.Authorize
            If .Prepare(Ordernr) Then
                If .Process() Then
                    'Hier kun je zaaken uitvoeren tijdens het fiateren van een order
                Else
                    LogActie("Problemen met fiateren order " & Ordernr & " " & MySalesOrder.ErrorMessages(0), 1, ISERROR)
                End If
            Else
                LogActie("Problemen met fiateren order " & Ordernr & " " & MySalesOrder.ErrorMessages(0), 1, ISERROR)
            End If
        End With
        MySalesOrder.Terminate()
        MySalesOrder = Nothing
    End Sub

    ''' <summary>
    ''' Appends one line to LogFile when logging is on: the current date and time, a marker chosen
    ''' by ShowAsError, Niveau * 3 spaces of indentation, then the text. For example, Niveau 2 with
    ''' ISERROR writes the time, " ***" and six spaces before the message. An unknown ShowAsError
    ''' value writes no marker.
    ''' </summary>
    Private Sub LogActie(ByVal Actie As String, ByVal Niveau As Integer, ByVal ShowAsError As Integer)
        Dim sw As System.IO.StreamWriter
        Dim MakError As String = ""

        If LogActies = True Then
            SyncLock LogLock
                ' File.AppendText creates the file when it does not exist, and the lock keeps
                ' opening, writing and closing one line together across concurrent requests.
                sw = System.IO.File.AppendText(LogFile)

                Select Case ShowAsError
                    Case ISERROR
                        MakError = " ***"
                    Case ISNOERROR
                        MakError = "    "
                    Case ISRAPPORTLINE
                        MakError = " ppp"
                End Select
                sw.WriteLine(Now & MakError & Space(Niveau * 3) & Actie)
                sw.Close()
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Doubles every single quote so the value can stand between quotes in an SQL literal: a'b
    ''' becomes a''b. Nothing else is changed, so every query that uses it has to wrap the result in
    ''' single quotes itself.
    ''' </summary>
    Private Function SqlText(ByVal Value As String) As String
        Return Replace(Value, "'", "''")
    End Function

    ''' <summary>
    ''' Computes available stock for warehouse "1" up to a far-future date from the SDK stock
    ''' function: the summed Stock minus the summed ToBeDeliverd over all returned rows, raised to 0
    ''' when negative. For example, stock 10 with 12 to be delivered gives -2, which becomes 0.
    ''' </summary>
    Private Function GetVrdOld(ByVal artcode As String) As Double
        Dim DBQVrd As New SDKDBQuery
        Dim DBSQLVrd As SDKQuery

        Dim MySDKStockDate As Date = #12/31/2100#
        Dim MyWarehouse As String
        Dim MyStock, MyTBD, MyTBR As Double

        MyStock = 0
        MyTBD = 0
        MyTBR = 0

        DBQVrd.InitializeSDKConnection(MyConnection)
        If DBQVrd.ErrorSDKDBQuery <> "" Then
            LogActie("Initialize went wrong", 1, ISERROR)
            GoTo ErrorHandler
        End If

        MyWarehouse = 1

        DBSQLVrd = DBQVrd.StockPerItemPerWarehousePerDate(artcode, MyWarehouse, MySDKStockDate)
        DBSQLVrd.FetchFirst()
        Do Until DBSQLVrd.EOF
            MyStock = MyStock + DBSQLVrd.vVar("Stock")
            MyTBD = MyTBD + DBSQLVrd.vVar("ToBeDeliverd")
            MyTBR = MyTBR + DBSQLVrd.vVar("ToBeReceived")
            DBSQLVrd.FetchNext()
        Loop

        GetVrdOld = MyStock - MyTBD
        If GetVrdOld < 0 Then
            GetVrdOld = 0
        End If

ErrorHandler:
        DBQVrd = Nothing
    End Function

    ''' <summary>
    ''' Returns the total of StockBalances.Quantity for one item across all its balance rows. An
    ''' unknown item, a NULL sum or a failed query gives 0.
    ''' </summary>
    Private Function GetVrd(ByRef Article As String) As Double
        Dim DBQVrd As New SDKDBQuery
        Dim DBSQLVrd As SDKQuery

        GetVrd = 0.0

        DBQVrd.InitializeSDKConnection(MyConnection)

        ' GROUP BY ItemCode with HAVING on the code yields at most one summed row, for that item
        ' only.
        DBSQLVrd = DBQVrd.ExecuteSQL("SELECT SUM(Quantity) AS Aantal FROM StockBalances WITH (nolock) GROUP BY ItemCode HAVING (Itemcode = '" & SqlText(Article) & "')")
        If DBQVrd.ErrorSDKDBQuery = "" Then
            DBSQLVrd.FetchFirst()
            If DBSQLVrd.RecordCount > 0 Then
                If IsDBNull(DBSQLVrd.vVar("Aantal")) Then
                    GetVrd = 0
                Else
                    GetVrd = DBSQLVrd.vVar("Aantal")
                End If
            Else
                GetVrd = 0
            End If
        Else
            GetVrd = 0
            LogActie("GetVrd--" & DBQVrd.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQVrd = Nothing
    End Function

    ''' <summary>
    ''' Reads one row of the CSSDKSTOCK table for an item and returns its Stock, delivering Plank,
    ''' InOrder and InBestelling through the ByRef arguments. All four values start at 0, so unknown
    ''' items and failed queries give zeros everywhere.
    ''' </summary>
    Private Function GetVrdVCD(ByRef Article As String, ByRef Plankvrd As Double, ByRef aantalord As Double, ByRef aantalbest As Double) As Double
        Dim DBQVrd As New SDKDBQuery
        Dim DBSQLVrd As SDKQuery

        GetVrdVCD = 0.0
        Plankvrd = 0.0
        aantalord = 0.0
        aantalbest = 0.0

        DBQVrd.InitializeSDKConnection(MyConnection)

        DBSQLVrd = DBQVrd.ExecuteSQL("SELECT Stock, Plank, InOrder, InBestelling FROM CSSDKSTOCK with (nolock) WHERE (Itemcode = '" & SqlText(Article) & "')")
        If DBQVrd.ErrorSDKDBQuery = "" Then
            DBSQLVrd.FetchFirst()
            If DBSQLVrd.RecordCount > 0 Then
                ' When Stock is NULL, the other three columns are not read and stay 0, even if
                ' they hold values.
                If IsDBNull(DBSQLVrd.vVar("Stock")) Then
                    GetVrdVCD = 0
                Else
                    GetVrdVCD = DBSQLVrd.vVar("Stock")
                    If IsDBNull(DBSQLVrd.vVar("Plank")) Then
                        Plankvrd = 0
                    Else
                        Plankvrd = DBSQLVrd.vVar("Plank")
                    End If

                    If IsDBNull(DBSQLVrd.vVar("InOrder")) Then
                        aantalord = 0
                    Else
                        aantalord = DBSQLVrd.vVar("InOrder")
                    End If

                    If IsDBNull(DBSQLVrd.vVar("InBestelling")) Then
                        aantalbest = 0
                    Else
                        aantalbest = DBSQLVrd.vVar("InBestelling")
                    End If
                End If
            Else
                GetVrdVCD = 0
            End If
        Else
            GetVrdVCD = 0
            LogActie("GetVrdVCD--" & DBQVrd.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQVrd = Nothing
    End Function

    ''' <summary>
    ''' Returns the item's UserNumber_01 as a Double, or 0 when the item is unknown, the value is
    ''' NULL or the query fails.
    ''' </summary>
    Private Function GetArtUN01(ByRef Article As String) As Double
        Dim DBQ As New SDKDBQuery
        Dim DBSQL As SDKQuery

        GetArtUN01 = 0.0

        DBQ.InitializeSDKConnection(MyConnection)

        DBSQL = DBQ.ExecuteSQL("SELECT UserNumber_01 FROM Items with (nolock) WHERE (Itemcode = '" & SqlText(Article) & "')")
        If DBQ.ErrorSDKDBQuery = "" Then
            DBSQL.FetchFirst()
            If DBSQL.RecordCount > 0 Then
                If IsDBNull(DBSQL.vVar("UserNumber_01")) Then
                    GetArtUN01 = 0
                Else
                    GetArtUN01 = DBSQL.vVar("UserNumber_01")
                End If
            Else
                GetArtUN01 = 0
            End If
        Else
            GetArtUN01 = 0
            LogActie("Controleren order--" & DBQ.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQ = Nothing
    End Function

    ''' <summary>
    ''' Returns the item's SalesPackagePrice, or 0 when no item has the code, the price is NULL or
    ''' the query fails. Prijslijst and PrijslijstValid call it once for every price list line.
    ''' </summary>
    Private Function GetVkp(ByRef Article As String) As Double
        Dim DBQ As New SDKDBQuery
        Dim DBSQL As SDKQuery

        GetVkp = 0.0

        DBQ.InitializeSDKConnection(MyConnection)

        DBSQL = DBQ.ExecuteSQL("SELECT SalesPackagePrice FROM Items with (nolock) WHERE (Itemcode = '" & SqlText(Article) & "')")
        If DBQ.ErrorSDKDBQuery = "" Then
            DBSQL.FetchFirst()
            If DBSQL.RecordCount > 0 Then
                If IsDBNull(DBSQL.vVar("SalesPackagePrice")) Then
                    GetVkp = 0
                Else
                    GetVkp = DBSQL.vVar("SalesPackagePrice")
                End If
            Else
                GetVkp = 0
            End If
        Else
            GetVkp = 0
            LogActie("Verkoopprijs artikel--" & DBQ.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQ = Nothing
    End Function

    ''' <summary>
    ''' True when the query returns a row whose item code equals Artcode when case is ignored; False
    ''' on either query error.
    ''' </summary>
    Private Function checkart(ByVal Artcode As String) As Boolean
        Dim DBQ As New SDKDBQuery
        Dim DBSQL As SDKQuery
        Dim SQLquery As String

        DBQ.InitializeSDKConnection(MyConnection)
        If DBQ.ErrorSDKDBQuery = "" Then
            SQLquery = "SELECT itemcode From items WHERE (itemcode = '" & SqlText(Artcode) & "')"
            DBSQL = DBQ.ExecuteSQL(SQLquery)
            If DBQ.ErrorSDKDBQuery = "" Then
                DBSQL.FetchFirst()
                If UCase(DBSQL.sChar("itemcode")) = UCase(Artcode) Then
                    checkart = True
                Else
                    checkart = False
                End If
            Else
                checkart = False
            End If
        Else
            checkart = False
            LogActie("Controleren artikel--" & DBQ.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQ = Nothing
    End Function

    ''' <summary>
    ''' Sums esr_aantal over open sales order lines that already have a delivered quantity, for one
    ''' debtor and one item: order not completed, ord_soort 'V', and line type 'V' only. The debtor
    ''' number must already be padded to six characters, as OpenstaandeArtikel passes it.
    ''' </summary>
    Private Function Geleverd(ByVal artcode As String, ByVal debiteur As String) As Double
        Dim DBQ As New SDKDBQuery
        Dim DBSQL As SDKQuery
        Dim SQLquery As String

        Geleverd = 0.0

        DBQ.InitializeSDKConnection(MyConnection)
        If DBQ.ErrorSDKDBQuery = "" Then
            SQLquery = "Select SUM(orsrg.esr_aantal) As Geleverd From orkrg WITH (nolock) INNER Join orsrg WITH (nolock) ON orkrg.ordernr = orsrg.ordernr Where (orkrg.afgehandld = 0) And (orsrg.aant_gelev <> 0) And (orkrg.ord_soort = 'V') And (orkrg.debnr = '" & SqlText(debiteur) & "') AND (orsrg.artcode = '" & SqlText(artcode) & "') AND (orsrg.ar_soort = 'V')"
            DBSQL = DBQ.ExecuteSQL(SQLquery)
            If DBQ.ErrorSDKDBQuery = "" Then
                DBSQL.FetchFirst()
                Geleverd = DBSQL.dDouble("Geleverd")
            End If
        Else
            LogActie("Controleren artikel--" & DBQ.ErrorSDKDBQuery, ISRAPPORTLINE, ISERROR)
        End If

        DBQ = Nothing
    End Function

    ''' <summary>
    ''' Order header sent to PostOrder. CreateOrder reads only Debiteurnummer, Referentie,
    ''' Leverwijze and Opmerkingen. The address, contact, date and total fields are part of the SOAP
    ''' contract, but this class does not copy them into the order.
    ''' </summary>
    Public Class OrderKop
        Public Debiteurnummer As String
        Public Referentie As String
        Public Adres As String
        Public Postcode As String
        Public Provincie As String
        Public Plaast As String
        Public Landcode As String
        Public Contactpersoon As String
        Public ContactpersoonTelefoonnummer As String
        Public ContactpersoonEmailadres As String
        Public Leverdatum As Date
        Public Leverwijze As String
        Public Opmerkingen As String
        Public TotaalBedrag As Double
    End Class

    ''' <summary>
    ''' One order line. Prijs is used only when PrijsInOrderRegel is "1"; a VplVariantArtikel of 1
    ''' makes the line free, and a NoStock of 1 gives it a back-order delivery date.
    ''' </summary>
    Public Class OrderRegel
        Public Artikel As String
        Public Aantal As Double
        Public Prijs As Double
        Public VplVariantArtikel As Long
        Public NoStock As Long
        Public Instructie As String
    End Class

    ''' <summary>
    ''' Result of PostOrder. Message is "ALL_OK" on success and an error text otherwise; Ordernummer
    ''' is empty on failure.
    ''' </summary>
    Public Class OrderResponse
        Public Message As String
        Public Ordernummer As String
    End Class

    ''' <summary>
    ''' One item picture. Picture is Nothing when the item has no stored picture or the read failed.
    ''' </summary>
    Public Class PictureData
        Public Artikel As String
        Public Omschrijving As String
        Public Bestandsnaam As String
        Public Picture() As Byte
    End Class

    ''' <summary>
    ''' Voorraad holds the summed stock from GetVrd, which is 0 for unknown items.
    ''' </summary>
    Public Class VrdData
        Public Artikel As String
        Public Voorraad As Double
    End Class

    ''' <summary>
    ''' The stock figures read by GetVrdVCD; all of them are 0 when the item has no row or its Stock
    ''' is NULL.
    ''' </summary>
    Public Class VrdDataExtend
        Public Artikel As String
        Public Voorraad As Double
        Public Plank As Double
        Public InBestelling As Double
        Public Inorder As Double
    End Class

    Public Class PrijslijstenDat
        Public Prijslijst As String
        Public Omschrijving As String
    End Class

    ''' <summary>
    ''' One price list with its lines. Arikelen is Nothing when the list has no lines.
    ''' </summary>
    Public Class PrijslijstenData
        Public Prijslijst As String
        Public Omschrijving As String
        Public Arikelen() As ArtPrijsData
    End Class

    Public Class ExtraOmschrijving
        Public Code As String
        Public Omschrijving As String
    End Class

    ''' <summary>
    ''' Flat item record returned by ArtikelGegevens. The user date and user number fields are
    ''' Strings that hold the converted text of the database values, and ExtraOmschrijvingen is
    ''' Nothing when the item has no artext rows.
    ''' </summary>
    Public Class ArtData
        Public Artikel As String
        Public Omschrijving As String
        Public Omschrijving_0 As String
        Public Omschrijving_1 As String
        Public Omschrijving_2 As String
        Public Omschrijving_3 As String
        Public Omschrijving_4 As String
        Public Artikelgroep As String
        Public Artikelgroepomschrijving As String
        Public Verkoopprijs As Double
        Public Verpakkingsomschrijving As String
        Public Assort1 As String
        Public Assort2 As String
        Public Assort3 As String
        Public Assort4 As String
        Public Assort5 As String
        Public Assort6 As String
        Public Assort7 As String
        Public Assort8 As String
        Public Assort9 As String
        Public Assort10 As String
        Public UserField_01 As String
        Public UserField_02 As String
        Public UserField_03 As String
        Public UserField_04 As String
        Public UserField_05 As String
        Public UserField_06 As String
        Public UserField_07 As String
        Public UserField_08 As String
        Public UserField_09 As String
        Public UserField_10 As String
        Public UserDate_01 As String
        Public UserDate_02 As String
        Public UserDate_03 As String
        Public UserDate_04 As String
        Public UserDate_05 As String
        Public UserNumber_01 As String
        Public UserNumber_02 As String
        Public UserNumber_03 As String
        Public UserNumber_04 As String
        Public UserNumber_05 As String
        Public UserNumber_06 As String
        Public UserNumber_07 As String
        Public UserNumber_08 As String
        Public UserNumber_09 As String
        Public UserNumber_10 As String
        Public UserNumber_11 As String
        Public UserNumber_12 As String
        Public UserNumber_13 As String
        Public UserYesNo_01 As String
        Public UserYesNo_02 As String
        Public UserYesNo_03 As String
        Public UserYesNo_04 As String
        Public UserYesNo_05 As String
        Public LongDescription As String
        Public PictureFilename As String
        Public BtwPercentage As Double
        Public InofExcl As String
        Public WareHouse As String

        Public ExtraOmschrijvingen() As ExtraOmschrijving
    End Class


    Public Class Assortments
        Public Assortiment As String
        Public Code As String
        Public Omschrijving As String
    End Class

    Public Class Artgroepen
        Public Artkelgroep As String
        Public Code As String
        Public Description_0 As String
        Public Description_1 As String
        Public Description_2 As String
        Public Description_3 As String
        Public Description_4 As String
    End Class

    ''' <summary>
    ''' One price list line. artcode is set for single-item lines and Artikelgroep for every other
    ''' linetype, and the other of the two is always an empty string.
    ''' </summary>
    Public Class ArtPrijsData
        Public artcode As String
        Public Artikelgroep As String
        Public Verkoopprijs As Double
        Public TypeKort As String
        Public Aantal1 As Double
        Public Prijs1 As Double
        Public Aantal2 As Double
        Public Prijs2 As Double
        Public Aantal3 As Double
        Public Prijs3 As Double
        Public Aantal4 As Double
        Public Prijs4 As Double
        Public Aantal5 As Double
        Public Prijs5 As Double
        Public Aantal6 As Double
        Public Prijs6 As Double
        Public Aantal7 As Double
        Public Prijs7 As Double
        Public Aantal8 As Double
        Public Prijs8 As Double
        Public Aantal9 As Double
        Public Prijs9 As Double
        Public Aantal10 As Double
        Public Prijs10 As Double
        Public Startdatum As Date
        Public Einddatum As Date
        Public Gewijzigdop As Date


    End Class

    ''' <summary>
    ''' One contact person of a debtor. ContactpersoonAktief carries the active_y value, or 0 when
    ''' it is NULL.
    ''' </summary>
    Public Class Contactpersonen
        Public Contactpersoon As String
        Public ContactpersoonVoornaam As String
        Public ContactpersoonTussenvoegsel As String
        Public ContactpersoonAchternaam As String
        Public ContactpersoonTelefoonnummer As String
        Public ContactpersoonEmailadres As String
        Public ContactpersoonAktief As Long
    End Class

    ''' <summary>
    ''' One delivery address. Its contact fields belong to the company's main contact, and the
    ''' telephone number comes from the address row.
    ''' </summary>
    Public Class Afleveradres
        Public Adres As String
        Public Postcode As String
        Public Plaats As String
        Public Provincie As String
        Public Landcode As String
        Public Contactpersoon As String
        Public ContactpersoonVoornaam As String
        Public ContactpersoonTussenvoegsel As String
        Public ContactpersoonAchternaam As String
        Public ContactpersoonTelefoonnummer As String
        Public ContactpersoonEmailadres As String
    End Class

    ''' <summary>
    ''' Debtor record. Afleveradressen and Contactpersonenen are Nothing when no rows were found,
    ''' and the String fields Landcode, Valuta, Status and Betalingsconditie show "0" for NULL.
    ''' </summary>
    Public Class DebGeg
        Public Debiteurnummer As String
        Public Debiteurnaam As String
        Public Adres As String
        Public Postcode As String
        Public Plaats As String
        Public Provincie As String
        Public Landcode As String
        Public Telefoonnummer As String
        Public Email As String
        Public Hoofdcontactpersoon As String
        Public ContactpersoonVoornaam As String
        Public ContactpersoonTussenvoegsel As String
        Public ContactpersoonAchternaam As String
        Public ContactpersoonTelefoonnummer As String
        Public ContactpersoonEmailadres As String
        Public Prijslijst As String
        Public Leverwijze As String
        Public UserYesNo_01 As String
        Public UserYesNo_02 As String
        Public UserYesNo_03 As String
        Public UserYesNo_04 As String
        Public UserYesNo_05 As String
        Public ClassificationId As String
        Public DefaultSelCode As String
        Public Vertegenwoordiger As Long
        Public Kredietlimiet As Double
        Public Betalingsconditie As String
        Public Valuta As String
        Public Status As String

        Public Afleveradressen() As Afleveradres
        Public Contactpersonenen() As Contactpersonen
    End Class

    ''' <summary>
    ''' Employee record. Status holds the BackOfficeBlocked value as text.
    ''' </summary>
    Public Class MedGeg
        Public Medewerkernummer As String
        Public Naam As String
        Public Voornaam As String
        Public Tussenvoegsel As String
        Public Achternaam As String
        Public Initialen As String
        Public Telefoonnummer As String
        Public Telefoonnummer2 As String
        Public Geslacht As String
        Public Emailadres As String
        Public Functieomschrijving As String
        Public Status As String
    End Class


    Public Class OpenOrders
        Public OpenOrderlines() As OpenOrderLine
    End Class

    ''' <summary>
    ''' One open sales order line. Referentie holds the header's document number, and PrijsRegel
    ''' holds the line amount.
    ''' </summary>
    Public Class OpenOrderLine
        Public Ordernr As String
        Public Referentie As String
        Public Artikel As String
        Public Omschrijving As String
        Public Aantal As Double
        Public PrijsPS As Double
        Public PrijsRegel As Double
    End Class

    ''' <summary>
    ''' One item's open order totals for a debtor. PrijsPS is the average of PrijsRegel over Aantal,
    ''' and Geleverd holds the delivered quantity from Geleverd.
    ''' </summary>
    Public Class OpenOrdersArt
        Public Artikel As String
        Public Omschrijving As String
        Public Aantal As Double
        Public PrijsPS As Double
        Public PrijsRegel As Double
        Public Geleverd As Double
    End Class

    ''' <summary>
    ''' One open order line for a single item. Orddat is already formatted as dd-MM-yyyy text.
    ''' </summary>
    Public Class OpenOrdersVoorArt
        Public Ordernr As String
        Public Orddat As String
        Public Referentie As String
        Public Leverwijze As String
        Public Aantal As Double
        Public Bedrag As Double
    End Class

    ''' <summary>
    ''' Status of one order, using "Ja" or "Nee" texts for the flags that StatusOrder fills.
    ''' </summary>
    Public Class OrderStatus
        Public Ordernr As String
        Public Gefiatteerd As String
        Public Bevestigd As String
        Public Geleverd As String
        Public Afgedrukt As String
        Public Gefactureerd As String
    End Class

    ''' <summary>
    ''' One invoice, built from grouped bank transactions. Factuurdatum and Vervaldatum are Strings
    ''' filled from sDate results.
    ''' </summary>
    Public Class Facturen
        Public Debiteurnummer As String
        Public Factuurnummer As String
        Public Factuurdatum As String
        Public Factuurbedrag As Double
        Public Omschrijving As String
        Public Referentie As String
        Public Vervaldatum As String
        Public BetaaldBedrag As Double
    End Class

    ''' <summary>
    ''' One invoice document. Factuur is Nothing when the attachment is missing or could not be
    ''' read.
    ''' </summary>
    Public Class FactuurData
        Public Debiteurnummer As String
        Public Factuurnummer As String
        Public Filenaam As String
        Public Factuur() As Byte
    End Class
End Class
