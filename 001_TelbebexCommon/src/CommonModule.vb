Imports System.Globalization
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Management
Imports CrystalDecisions.CrystalReports.Engine
Imports System.IO
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Xml.Serialization
Imports CrystalDecisions.Shared
Imports System.Text
Imports System.Text.RegularExpressions
Imports Dictionary = Telbebex.Resources.Dictionary
Imports System.IO.Ports
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Security.Cryptography

''' <summary>
''' Модул в който са дефинирани константни стойности, индикатори за видове операции, плащания, отчети и др.
''' </summary>
''' <remarks></remarks>
Public Module CommonModule


#Region "Константи"

#Region "ReportResults commands"
  ''' <summary>
  ''' Commands that a report result view can offer for the rows it shows; ReportsResultStructure
  ''' carries one of them in CommandID to the code that acts on the selection.
  ''' </summary>
  Public Enum ReportResultsCommands
    None
    EditSelectedDocument
    CreateOperationFromSelection
    OpenConsignation
    CreatePayment
    OpenConsignationBySupplier
  End Enum
#End Region

#Region "Operation Print"

  ''' <summary>
  ''' Дава възможност след залепянето на стоки във фактура за дата в миналото да се запази старата дата при печатане
  ''' </summary>
  ''' <remarks></remarks>
  Public statusBarDate As String
  ''' <summary>
  ''' Дава възможност след залепянето на стоки във фактура за пореден номер на контрола в миналото да се запази при печатане
  ''' </summary>
  ''' <remarks></remarks>
  Public statusBarTag As DateTime

#End Region

#Region "Scaling Proportions"

  ''' <summary>
  ''' Ratio between current DpiX system setting and default value of 96 DPI
  ''' </summary>
  ''' <remarks></remarks>
  Public DpiXRatio As Single

  ''' <summary>
  ''' Ratio between current DpiY system setting and default value of 96 DPI
  ''' </summary>
  ''' <remarks></remarks>
  Public DpiYRatio As Single

  ''' <summary>
  ''' Default DpiX setting as specified on http://msdn.microsoft.com/en-us/library/system.drawing.graphics.dpix.aspx
  ''' </summary>
  ''' <remarks>DpiX = Horizontal dots per inch of the display device associated with this Graphics</remarks>
  Public Const DefaultDpiX As Single = 96

  ''' <summary>
  ''' Default DpiY setting as specified on http://msdn.microsoft.com/en-us/library/system.drawing.graphics.dpix.aspx
  ''' </summary>
  ''' <remarks>DpiY = Vertical dots per inch of the display device associated with this Graphics</remarks>
  Public Const DefaultDpiY As Single = 96

#End Region


#Region "Discount"

  ''' <summary>
  ''' Display format for discount percentages with one decimal place, so 12.34 shows as "12.3"; it
  ''' matches DiscountDecimalPlaces, and changing one without the other makes the shown digits and
  ''' that constant disagree.
  ''' </summary>
  Public Const DiscountFormat As String = "0.0"

  ''' <summary>
  ''' Two-decimal format for addition percentages; 5.678 shows as "5.68" because the custom format
  ''' rounds at the third decimal.
  ''' </summary>
  Public Const AdditionPercentFormat As String = "0.00"
  ''' <summary>
  ''' Брой десетични знаци за отстъпка.
  ''' </summary>
  ''' <remarks></remarks>
  Public Const DiscountDecimalPlaces As Integer = 1

#End Region

#Region "StdMeasures"

  ''' <summary>
  ''' Placeholder lot text; GetComputerIP returns this same constant when it finds no usable
  ''' address, so the two share one sentinel value.
  ''' </summary>
  Public Const DefaultLot As String = "NA"

#End Region

  ''' <summary>
  ''' Windows message number for character input (WM_CHAR), used where raw key characters are posted
  ''' or filtered.
  ''' </summary>
  Public Const WM_CHAR As Integer = 258

  Public Const SMARTPRINTER_DEFAULT_URL As String = "http://localhost:8000"

  Public Const ExcelTempFileName As String = "~tmpxls.xls"
  Public Const ExcelDocumentsFolder As String = "Templates"
  Public Const UsersReportsFolder As String = "UsersReports"
  Public Const DocumentsFolder As String = "Documents"

#End Region

  ''' <summary>
  ''' Backing store for BlockData: the setter writes the Crypto.EncryptText result here and the
  ''' getter decrypts it on every read, so this field never holds the value as it was assigned.
  ''' </summary>
  Private d_prm As String
  ''' <summary>
  ''' Cache for MDIShellText; Nothing means not yet built, so the resource lookup and the
  ''' administrator check run only on the first read.
  ''' </summary>
  Private m_MDIShellText As String
  ''' <summary>
  ''' Compared by ChechForUserNumberCompability, which calls Trim on it, so UserNumber must be
  ''' assigned before that function runs.
  ''' </summary>
  Private m_userNumber As String
  ''' <summary>
  ''' Cache of the application data folder, filled by the first GetApplicationDataPath call and
  ''' reused afterwards.
  ''' </summary>
  Private _appDataPath As String = Nothing
  ''' <summary>
  ''' The queue behind EmailQueue; the getter hands out synchronized wrappers around this object
  ''' rather than the object itself.
  ''' </summary>
  Private m_emailQueue As New Queue()
  Private m_EmailProperties As New EmailFields()
  ''' <summary>
  ''' Stack shared by DataGridViewControlOnFocusPush and the ControlOnFocus property; it holds plain
  ''' Objects, so grid cells and other entries can be mixed on it.
  ''' </summary>
  Private m_ControlOnFocus As New Stack(Of Object)()
  ''' <summary>
  ''' Built lazily by the ApplicationCulture getter; Nothing until the first read.
  ''' </summary>
  Private m_ApplicationCulture As CultureInfo = Nothing

#Region "Enumerations"
  ''' <summary>
  ''' Виды на отчетите
  ''' </summary>
  ''' <remarks></remarks>
  Public Enum ReportType
    ''' <summary>
    ''' Report kinds are numbered consecutively from Sales = 0, so inserting a member anywhere but
    ''' the end renumbers every member after it and changes any value already saved or compared as a
    ''' number.
    ''' </summary>
    Sales = 0
    Deliveries
    Transfers
    Wastes
    WriteOuts
    Revisions
    Consigments
    ConsigmentsFlow
    Orders
    Offers
    Proforms
    Requests

    Partners
    Goods
    Users
    Objects
    Currencies
    GoodsMoves
    PrivatesReports

    GoodsQtty
    GoodsAvailable
    GoodsList
    GoodsInvoice
    SalesDeliveriesByGoods
    OperationsPeriod

    GoodProfit
    GoodSaleValue
    GoodSaleQtty
    GoodMinQtty
    GoodOperations
    MinQtty

    PartnersSales
    PartnersDeliveries
    ParnersByProfit
    PartnersByTurnover
    ObjectsSales
    ObjectsDeliveries
    ObjectsByProfit
    ObjectsByTurnover
    UsersSales
    UsersDeliveries
    UsersByProfit
    UsersByTurnover
    SalesBySum
    DeliveriesBySum
    PublishedInvoices
    ReceivedInvoices

    PaymentsByDocuments
    PaymentsChronology
    PaymentsByPartners

    Incomes
    AllOperations
    Production
    Recipe
    ComplexProduction
    ComplexRecipe
    Guarantees
    DueByConsignators
    OperationsGrouping
    GoodsBalance
    DebitNotes
    CreditNotes
    DebitNotesOper
    CreditNotesOper
    GoodsBalanceNEW
    Owners
    PaymentsDates
    CashBook
    AdvancePayment
    TransferGrouping
    Refunds
    Transformation
    ECRReceipt
    ApplicationLog
    DocumentsList
    SupplierDebitNoteOper
    SupplierCreditNoteOper
    SupplierDebitNote
    SupplierCreditNote
    DublicatedNomenclatures
    InputControl
    'РЕГ18
    ConsigmentsBySupplier
    ConsigmentsBySupplierFlow
    DueByConsignatorsBySupplier
  End Enum

  Public Enum ReportResultViewType
    GridView
    CrystalView
  End Enum

  Public Enum ColumnNavType
    NoEdit = 0
    Edit
    Nomenclature
  End Enum

  Public Enum DateFilterRange
    All
    Today
    WeekAgo
    MonthAgo
    YearAgo
    Custom
  End Enum

  Public Enum PrintAndSendEmail
    Print
    SendEmail
    PrintAndSendEmail
    None
  End Enum


  ''' <summary>
  ''' Stored as a Byte; with two members BySellGoods is 0 and ByRestGoods is 1.
  ''' </summary>
  Public Enum ConsignationAccountingTypes As Byte
    BySellGoods
    ByRestGoods
  End Enum

#End Region

#Region "Structure"

  ''' <summary>
  ''' Delegate types for the public callback fields below. Whatever code assigns a field decides
  ''' what the call does; a field that has not been assigned is Nothing, so invoking it throws a
  ''' NullReferenceException.
  ''' </summary>
  Public Delegate Sub DelegateEmail(ByVal email As Telbebex.Common.EmailFields)
  Public Delegate Function DelegateSMTP() As Boolean
  Public Delegate Sub DelegateEmailMessage(ByVal message As String, ByVal caption As String, ByVal button As Object, ByVal icon As Object)
  Public Delegate Sub DelegateComPortOpen(ByVal name As String)
  Public Delegate Sub DelegateComPortDataReceived(ByVal data As String)
  Public Delegate Sub DelegateToolBar()
  Public Delegate Sub DelegatePrintAgainOperation(ByVal operType As TOperType, ByVal acct As Integer)
  Public Delegate Sub DelegateAutomaticRequest(ByVal objectID As Integer, ByVal userID As Integer, ByVal operationTable As DataTable)
  Public Delegate Sub DelegatePrintCrystal(ByVal filePath As String, ByVal ds As System.Data.DataSet)
  Public Delegate Sub DelegateSetObject(ByVal objectName As String)
  Public Delegate Sub DelegateSetStatus(ByVal Message As String)
  Public Delegate Sub DelegateSetTempStatus(ByVal Message As String)
  Public Delegate Sub DelegateSetTempStatusWithColor(ByVal Message As String, ByVal color As Color)
  Public Delegate Sub DelegateSetPercent(ByVal Perc As Double)
  Public Delegate Sub DelegateCloseActiveForms(ByVal Value As Boolean)
  Public Delegate Sub DelegateShowTouchScreen(ByVal Value As Boolean)
  Public Delegate Function DelegateActiveUser() As Boolean
  Public Delegate Function DelegateActiveUserWithPassword(ByVal isTouchscreen As Boolean, ByVal password As String) As Boolean
  Public Delegate Function DelegateMDIParent() As Form
  Public Delegate Sub DelegateApplyConfig()
  Public Delegate Sub DelegateApplySecurity()
  Public Delegate Sub DelegateRefreshOperations(ByVal Nomeclature As TDatabase)
  Public Delegate Sub DelegateCreateOperationFromReportResult(ByVal rptResult As ReportsResultStructure)
  Public Delegate Function DelegateGetLanguage() As String
  Public Delegate Function DelegateGetQttyFromScale(ByVal priceOut As Double) As String
  Public Delegate Sub DelegateFillNewDbWithWizardForSetup(ByVal dbNew As Data.Database)

  '' Задаване на метод - email изпращане при поискване
  Public EmailTask As DelegateEmail

  '' Задаване на метод - проверка за настъпила промяна в SMTP настройките
  Public CheckSMTPConfig As DelegateSMTP

  '' Задаване на метод - визуализиране на съобщение в глобалното поле за съобщения
  Public ShowEmailMessage As DelegateEmailMessage

  '' Задаване на метод - отваряне на serial порта
  Public ComPortOpen As DelegateComPortOpen

  '' Задаване на метод - визуализиране на лентите с бутони
  Public ToolBarVisibility As DelegateToolBar

  '' Задаване на метод - взема данни за последно отпечатан документ и задава да се отпечата друг документ за номенклатура и контрагент
  Public PrintAgainOperation As DelegatePrintAgainOperation

  ''' <summary>
  ''' Like the callbacks above, this and the following fields stay Nothing until assigned, and
  ''' calling one before that throws.
  ''' </summary>
  Public AutomaticRequest As DelegateAutomaticRequest

  Public PrintCrystal As DelegatePrintCrystal

  Public SetMDIObject As DelegateSetObject

  Public SetMDIStatus As DelegateSetStatus

  Public SetMDITempStatus As DelegateSetTempStatus

  Public SetMDITempStatusWithColor As DelegateSetTempStatusWithColor

  Public SetMDIPercent As DelegateSetPercent

  Public ExitChangeBase As DelegateCloseActiveForms

  Public ShowTouchScreen As DelegateShowTouchScreen

  Public ActiveUserChange As DelegateActiveUser

  Public ActiveUserChangeWithPassword As DelegateActiveUserWithPassword

  ''' <summary>
  ''' Returns whatever Form the assigning code supplies, letting this module reach the main window
  ''' without knowing its concrete type.
  ''' </summary>
  Public GetMDIParent As DelegateMDIParent

  Public ApplyConfiguration As DelegateApplyConfig

  Public ApplyUserSecurity As DelegateApplySecurity

  Public RefreshOper As DelegateRefreshOperations

  Public CreateOperationFromReportResult As DelegateCreateOperationFromReportResult

  Public GetLanguage As DelegateGetLanguage

  ''' <summary>
  ''' Receives the sale price and returns the quantity as text, so parsing the number is left to the
  ''' caller.
  ''' </summary>
  Public GetScaleQtty As DelegateGetQttyFromScale

  Public FillNewDbWithWizardForSetup As DelegateFillNewDbWithWizardForSetup

#End Region

#Region "Functions"

  ''' <summary>
  ''' Measures the drawn width of txt in pixels with character-range measurement, which reports the
  ''' extent of the characters rather than the padded size MeasureString gives. The result is the
  ''' right edge of the measured range plus a margin of 1 pixel, or 8 pixels with addOffset.
  ''' </summary>
  Public Function MIMeasureString(g As Graphics, txt As String, fnt As Font, Optional addOffset As Boolean = False) As Integer
    Dim sf As New StringFormat
    Dim rg As Region()
    ' Measurement takes place inside this fixed 1000 by 1000 layout box starting at the origin, so
    ' the right edge equals the text width.
    Dim rf As New RectangleF(0, 0, 1000, 1000)
    Dim offset As Integer = 1
    If addOffset Then
      offset = 8
    End If
    ' One range covering the whole string, so the single Region returned spans all characters.
    sf.SetMeasurableCharacterRanges(New CharacterRange(0) _
     {New CharacterRange(0, txt.Length)})
    rg = New Region(1) {}
    ' Empty text returns 0 without measuring, since a zero-length range has no bounds to read.
    If txt <> String.Empty Then
      rg = g.MeasureCharacterRanges(txt, fnt, rf, sf)
      rf = rg(0).GetBounds(g)
      ' The Single sum converts implicitly to Integer with rounding, so a right edge of 42.6 with
      ' addOffset False gives 43.6 and returns 44.
      Return rf.Right + offset
    Else
      Return 0
    End If

  End Function

  ''' <summary>
  ''' Speaks SMTP directly over a TCP socket to the configured public mail server on port 587. It
  ''' logs in with AUTH LOGIN using the stored user and password and sends one plain-text message.
  ''' Errors of any kind are written through WriteError and not rethrown.
  ''' </summary>
  Public Sub SendMailViaPublicServer(MailFrom As String, MailTo As String, Subject As String, Body As String)
    Dim sckSend As System.Net.Sockets.Socket = Nothing
    Dim remoteHostEntry As System.Net.IPHostEntry = New System.Net.IPHostEntry
    Try
      remoteHostEntry = System.Net.Dns.GetHostEntry(My.Settings.PublicMailServer)
      ' Tries the resolved addresses in order and keeps the first that connects. Connect throws
      ' when an address refuses, which jumps to the Catch and ends the whole send instead of
      ' moving on to the next address.
      For Each address As System.Net.IPAddress In remoteHostEntry.AddressList
        Dim remoteEP As System.Net.IPEndPoint = New System.Net.IPEndPoint(address, 587)
        Dim candidateSocket As System.Net.Sockets.Socket = New System.Net.Sockets.Socket(remoteEP.AddressFamily, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
        candidateSocket.Connect(remoteEP)
        If (candidateSocket.Connected) Then
          sckSend = candidateSocket
          Exit For
        End If
      Next
      ' When no socket connected, the method returns without sending and without logging anything.
      If sckSend Is Nothing Then
        Exit Sub
      End If
      ' Initialize socket for receiving buffer. 
      Dim receiveBuf As Byte() = New Byte(255) {}
      Dim returnValue As Integer
      Dim event1 As String
      ' ***** EHLO command 
      Dim command As String = "EHLO" + vbCrLf
      Dim result As String
      Dim sendBuf As Byte() = Encoding.ASCII.GetBytes(command)
      ' Each command is followed by one Receive of up to 256 bytes, which waits for the server's
      ' reply so the commands go out in the sequence the protocol needs; the reply text lands in
      ' result, but nothing branches on it.
      sckSend.Send(sendBuf)
      ' ***** AUTH LOGIN command 
      event1 = ""
      returnValue = sckSend.Receive(receiveBuf)
      result = ""
      result = System.Text.Encoding.ASCII.GetString(receiveBuf)
      command = "AUTH LOGIN" + vbCrLf
      sendBuf = Encoding.ASCII.GetBytes(command)
      sckSend.Send(sendBuf)
      returnValue = sckSend.Receive(receiveBuf)
      event1 = ""
      result = System.Text.Encoding.ASCII.GetString(receiveBuf)
      ' ***** AUTH LOGIN command first Proper Username 
      command = Base64Encode(My.Settings.PublicMailUser) + vbCrLf
      sendBuf = Encoding.ASCII.GetBytes(command)
      sckSend.Send(sendBuf)
      returnValue = sckSend.Receive(receiveBuf)
      event1 = ""
      result = System.Text.Encoding.ASCII.GetString(receiveBuf)
      ' ***** AUTH LOGIN command second Proper Password 
      command = Base64Encode(My.Settings.PublicMailPassword) + vbCrLf
      sendBuf = Encoding.ASCII.GetBytes(command)
      sckSend.Send(sendBuf)
      returnValue = sckSend.Receive(receiveBuf)
      event1 = ""
      result = System.Text.Encoding.ASCII.GetString(receiveBuf)
      ' ***** MAIL FROM command 
      command = "MAIL FROM: " + MailFrom + vbCrLf
      sendBuf = Encoding.ASCII.GetBytes(command)
      sckSend.Send(sendBuf)
      returnValue = sckSend.Receive(receiveBuf)
      event1 = ""
      result = System.Text.Encoding.ASCII.GetString(receiveBuf)
      ' ***** RCPT TO: email command 
      command = "RCPT TO: " + MailTo + vbCrLf
      sendBuf = Encoding.ASCII.GetBytes(command)
      sckSend.Send(sendBuf)
      returnValue = sckSend.Receive(receiveBuf)
      event1 = ""
      result = System.Text.Encoding.ASCII.GetString(receiveBuf)
      ' ***** DATA 
      command = "DATA" + vbCrLf
      sendBuf = Encoding.ASCII.GetBytes(command)
      sckSend.Send(sendBuf)
      returnValue = sckSend.Receive(receiveBuf)
      event1 = ""
      result = System.Text.Encoding.ASCII.GetString(receiveBuf)
      ' ***** Send message containing From Name, Subject Name and Message Body 
      command = "Subject: " + Subject + vbCrLf + "From: " + MailFrom + vbCrLf + "To: " + MailTo + vbCrLf + vbCrLf
      ' A line holding only a period ends the DATA section; the server's reply to it is read
      ' before QUIT is sent.
      command = command + Body + vbCrLf + "." + vbCrLf
      sendBuf = Encoding.ASCII.GetBytes(command)
      sckSend.Send(sendBuf)
      returnValue = sckSend.Receive(receiveBuf)
      event1 = ""
      result = System.Text.Encoding.ASCII.GetString(receiveBuf)
      ' ***** Quit command to end mail communication with server 
      command = "QUIT" + vbCrLf
      sendBuf = Encoding.ASCII.GetBytes(command)
      sckSend.Send(sendBuf)
      returnValue = sckSend.Receive(receiveBuf)
      event1 = ""
      result = System.Text.Encoding.ASCII.GetString(receiveBuf)
    Catch ex As Exception
      WriteError(ex, "CommonModule.SendMailViaPublicServer")
    End Try
  End Sub


  ''' <summary>
  ''' Sends one message through System.Net.Mail on port 25. With an empty server name the configured
  ''' public server and its stored user and password are used; with a named server the credentials
  ''' are empty strings. Failures are logged through WriteError and swallowed, so the caller gets no
  ''' signal that sending failed.
  ''' </summary>
  Public Sub SendMail(server As String, sender As String, reciever As String, subject As String, body As String)
    Dim user As String = String.Empty
    Dim pass As String = String.Empty

    If String.IsNullOrEmpty(server) Then
      server = My.Settings.PublicMailServer
      user = My.Settings.PublicMailUser
      pass = My.Settings.PublicMailPassword
    End If

    Try
      Dim mail As New System.Net.Mail.MailMessage
      Dim SmtpMail As New System.Net.Mail.SmtpClient()
      SmtpMail.Credentials = New System.Net.NetworkCredential(user, pass)
      SmtpMail.Port = 25
      SmtpMail.Host = server
      mail = New System.Net.Mail.MailMessage
      mail.From = New System.Net.Mail.MailAddress(sender)
      ' MailAddressCollection.Add accepts a comma-separated list, so several recipients can be
      ' passed in one reciever string.
      mail.To.Add(reciever)
      mail.Subject = subject
      mail.Body = body

      SmtpMail.Send(mail)
    Catch Exp As Exception
      WriteError(Exp, "CommonModule.SendMail")
    End Try
  End Sub

  ''' <summary>
  ''' ASCII encoding replaces any character outside 0 to 127 with "?" before base64, so non-ASCII
  ''' text does not survive; plain "ab" becomes "YWI=".
  ''' </summary>
  Public Function Base64Encode(ByVal SorceString As String) As String
    Dim Code As System.Text.Encoding = System.Text.Encoding.ASCII
    Dim Bytes As Byte() = Code.GetBytes(SorceString)
    Return Convert.ToBase64String(Bytes)
  End Function

  ''' <summary>
  ''' Дектектира сигнала от баркод четеца и връща баркода
  ''' </summary>
  ''' <param name="KeyCode">Код на клавиша от глобалната променлива Keycode на събитието KeyDown</param>
  ''' <param name="BarCode">Предава по референция стойността на баркода</param>
  ''' <returns>Връща True в случай, че е засечен баркод, иначе връща False</returns>
  ''' <remarks></remarks>
  Public Function BarCodeDetect(ByRef KeyCode As Integer, ByRef BarCode As String) As Boolean
    ' Filter that removes the special characters which trigger events
    '     when scanned
    Dim FiltChars As String
    ' Time at last event
    Static LastTime As Integer
    ' Content of the bar code string buffer
    Static ConectStr As String

    ' Tells a scanner from typing by speed. Every key must arrive within 500 ms of the first key
    ' of the current run and belong to the allowed set, and an Enter that closes a run longer than
    ' 7 characters counts as a barcode. The Static buffer and time are shared by every caller, so
    ' keys from two controls feeding this function mix into one run.
    Dim Detected As Boolean = False

    ' Chr of the key code gives the right character for letters and main-keyboard digits, because
    ' their Keys values equal their ASCII codes; other keys give unrelated characters.
    Dim SurCode As Char = Chr(KeyCode)

    ' The minus key is taken as "-"
    If KeyCode = Keys.OemMinus Then
      ' The minus key's Keys value is not the code of "-", so it is mapped by hand and dashed
      ' barcodes still pass the filter.
      SurCode = "-"c
    End If

    ' Gaps > 500 ms don't count.
    ' Unimportant keys are also discarded

    FiltChars = " 0123456789"

    ' Control characters of allowed bar codes

    FiltChars &= "?" & Chr(191) & Chr(16) & Chr(186) & Chr(144) & Chr(20) & "-" & vbCr

    ' Other characters
    '     are entered.

    For Nr As Integer = 65 To 90
      ' Adds the uppercase letters A to Z. With the lines above, the allowed set is space, digits,
      ' the listed punctuation and control codes, "-" and carriage return, which is also what
      ' Chr(Keys.Enter) yields, so Enter passes the filter.
      FiltChars = FiltChars & Chr(Nr)
    Next Nr

    ' True when the key is outside the allowed set; such a key discards the current run just as a
    ' pause over 500 ms does.
    Dim TestPrevBarCode As Boolean = (FiltChars.IndexOf(SurCode) = -1)

    ' Determine whether a key was written
    '     or bar code trigger drawn

    If ((Environment.TickCount - LastTime > 500) _
      Or TestPrevBarCode) Then
      ' LastTime is set only when a run starts, so the 500 ms limit covers the whole run from its
      ' first key rather than the gap between keys; a 12-character scan plus its Enter must all
      ' arrive within half a second.
      LastTime = Environment.TickCount
      ' The rejected or late key becomes the first character of the new run.
      ConectStr = SurCode
    Else
      If KeyCode = Keys.Enter Then    'End
        ' Runs of 7 characters or fewer ending in Enter are treated as typing and dropped.
        ' Example: "12345678" followed by Enter within 500 ms is a run of length 8 and is
        ' detected, while "1234567" is not.
        If ConectStr.Length > 7 Then
          ' KeyCode is ByRef, so after a detection the caller's key value reads Keys.Back instead
          ' of Enter.
          KeyCode = Keys.Back
          ' Zeroing the time makes the next key start a fresh run.
          LastTime = 0
          Detected = True
          ' The listed control codes are stripped from the returned barcode only; the Static
          ' buffer keeps them until the next run replaces it.
          BarCode = ConectStr.Replace(Chr(16), "")
          BarCode = BarCode.Replace(Chr(144), "")
          BarCode = BarCode.Replace(Chr(20), "")
        Else
          ConectStr = ""
        End If
      Else        'No end
        ' Pattern to arm the keyboard string.
        ConectStr &= SurCode
      End If
    End If

    Return Detected
  End Function

  ''' <summary>
  ''' Дектектира сигнала от баркод четеца и връща баркода
  ''' </summary>
  ''' <param name="keyCode">Код на клавиша от глобалната променлива Keycode на събитието KeyDown</param>
  ''' <param name="barCode">Предава по референция стойността на баркода</param>
  ''' <returns>Връща True в случай, че е засечен баркод, иначе връща False</returns>
  ''' <remarks></remarks>
  Public Function IsBarcodeDetected(ByVal keyCode As Integer, ByRef barCode As String) As Boolean
    ' Simpler variant of BarCodeDetect with its own Static buffer and time. It has no character
    ' filter and no minimum length, so any Enter within 500 ms of a run's first key reports
    ' whatever the run holds, minus one control code.
    Dim detected As Boolean = False
    Dim surCode As Char = Chr(keyCode)
    Static lastTime As Integer
    Static conectStr As String
    ' As in BarCodeDetect, lastTime changes only when a run starts, so the whole run must fit into
    ' 500 ms.
    If (Environment.TickCount - lastTime > 500) Then
      lastTime = Environment.TickCount
      conectStr = surCode
    Else

      If keyCode = Keys.Enter Then    'End
        keyCode = Keys.Back
        lastTime = 0
        detected = True
        barCode = conectStr.Replace(Chr(16), "")
      Else        'No end
        conectStr &= surCode
      End If
    End If
    Return detected
  End Function

  ''' <summary>
  ''' Проверява дали програмата Barcode Printer Pro е инсталирана на компютъра
  ''' </summary>
  ''' <returns>Връща TRUE ако е инсталирана програмата и  FALSE ако не е</returns>
  ''' <remarks></remarks>
  Public Function IsBarcodePrinterProInstalled() As Boolean
    ' Reads the install folder from the registry and reports True only when the wizard executable
    ' exists there. An absent key reads as Nothing, which Visual Basic compares as equal to
    ' String.Empty, so execution leaves the If without a Return and the function yields its
    ' default False; any exception also gives False.
    Try
      Dim installPath As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Telbebex\Barcode Printer Pro", _
                                                                "Install Path", _
                                                                String.Empty)

      If installPath <> String.Empty Then
        Return File.Exists(Path.Combine(installPath, "MiBarcodePrinterProWizard.exe"))
      End If
    Catch
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Връща пълен път до приложението Barcode Printer Pro  в Регистрите на Windows
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetBarcodePrinterProInstallPath() As String
    ' The installation check runs first, so callers get either the full path to an executable that
    ' exists or String.Empty, never a path to a missing file.
    If IsBarcodePrinterProInstalled() Then
      Dim installPath As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Telbebex\Barcode Printer Pro", _
                                                                "Install Path", _
                                                                String.Empty)
      Return Path.Combine(installPath, "MiBarcodePrinterProWizard.exe")
    End If

    Return String.Empty
  End Function

  ''' <summary>
  ''' Maps a TLanguage to its culture name, defaulting to "bg-BG" for a value with no case. With
  ''' shortName only the first two characters are kept, so Serbian gives "sr" from "sr-Latn-CS" and
  ''' EnglishUS gives "zu". Each of these two-letter results maps back to the same language in
  ''' GetLanguageByTwoLetterISOLanguageName.
  ''' </summary>
  Public Function GetCultureName(ByVal language As TLanguage, Optional ByVal shortName As Boolean = False) As String
    Dim cultureName As String = String.Empty

    Select Case language
      Case TLanguage.Bulgarian
        cultureName = "bg-BG"

      Case TLanguage.English
        cultureName = "en-US"

      Case TLanguage.German
        cultureName = "de-DE"

      Case TLanguage.Russian
        cultureName = "ru-RU"

      Case TLanguage.Turkish
        cultureName = "tr-TR"
      Case TLanguage.Albanian
        cultureName = "sq-AL"
      Case TLanguage.Serbian
        cultureName = "sr-Latn-CS"
      Case TLanguage.Romanian
        cultureName = "ro-RO"
      Case TLanguage.Greek
        cultureName = "el-GR"
      Case TLanguage.EnglishUS
        cultureName = "zu-ZA"
      Case TLanguage.Armenian
        cultureName = "hy-AM"
      Case TLanguage.Georgian
        cultureName = "ka-GE"
      Case TLanguage.Spanish
        cultureName = "es-ES"
      Case TLanguage.Ukrainian
        cultureName = "uk-UA"
      Case TLanguage.Polish
        cultureName = "pl-PL"
      Case TLanguage.Latvian
        cultureName = "lv-LV"
      Case TLanguage.Finnish
        cultureName = "fi-FI"
      Case TLanguage.Arabic
        cultureName = "ar-DZ"
      Case TLanguage.Turkmen
        cultureName = "tk-TM"
      Case Else
        cultureName = "bg-BG"
    End Select

    Dim index As Integer = cultureName.Length

    If shortName Then
      index = 2
    End If

    Return cultureName.Substring(0, index)
  End Function

  ''' <summary>
  ''' Switches the process cursor to the wait cursor or back to the arrow, and assigns only when the
  ''' current cursor is a different one.
  ''' </summary>
  Public Sub Busy(ByVal Flag As Boolean)
    If Flag Then
      If Cursor.Current IsNot Cursors.WaitCursor Then
        Cursor.Current = Cursors.WaitCursor
        Cursor.Current.Dispose()
      End If
    Else
      If Cursor.Current IsNot Cursors.Arrow Then
        Cursor.Current = Cursors.Arrow
        Cursor.Current.Dispose()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Pumps pending window messages and then restores the cursor that was current before, so a wait
  ''' cursor set by Busy survives handlers that change it during the pump; givePrecedence calls this
  ''' on every pass.
  ''' </summary>
  Public Sub DoEvents()
    Dim cs As Cursor = Cursor.Current
    Application.DoEvents()
    If Not cs Is Cursor.Current Then
      Cursor.Current = cs
    End If
  End Sub

  ''' <summary>
  ''' Връща ресурса за даден диск
  ''' </summary>
  ''' <param name="DrvLetter">Буква на диска за който се иска</param>
  ''' <param name="Mode">Вид ресурс - свободен или общ</param>
  ''' <returns>Ресурс на диска в мегабайти</returns>
  ''' <remarks></remarks>
  Public Enum DiskSpace As Byte
    Free
    Total
  End Enum
  ''' <summary>
  ''' Queries WMI for the logical disk whose device id is the first character of DrvLetter followed
  ''' by a colon, so "C", "C:" and "C:\" address the same disk. Byte counts are divided by 1024
  ''' twice to give megabytes, so 1073741824 bytes returns 1024. A Mode with no case returns 0.
  ''' </summary>
  Public Function GetDiskSpace(DrvLetter As String, Mode As DiskSpace) As Double
    If DrvLetter <> "" Then DrvLetter = DrvLetter.Substring(0, 1)

    Dim ltdInfo As New Management.ManagementObject("win32_logicaldisk.deviceid=" & Chr(34) & DrvLetter & ":" & Chr(34))
    ' Get loads the disk's properties and throws a ManagementException when no disk has that
    ' letter; nothing here catches it.
    ltdInfo.Get()

    Select Case Mode
      Case DiskSpace.Free
        Return Convert.ToDouble(ltdInfo("FreeSpace")) / 1024 / 1024

      Case DiskSpace.Total
        Return Convert.ToDouble(ltdInfo("Size")) / 1024 / 1024

    End Select

  End Function

  ''' <summary>
  ''' Groups the rows of tbl by the named columns into a new table with the same schema, summing
  ''' SumCol within each group; tbl itself is not modified. The other columns of a group row take
  ''' the values of the last source row in that group. Example: rows (A, 2), (A, 3), (B, 1) grouped
  ''' on the first column and summed on the second give (A, 5) and (B, 1).
  ''' </summary>
  Public Function GetGroupedTable(ByRef tbl As DataTable, _
                                   ByVal groupCols() As String, _
                                   ByVal SumCol As DataColumn) As DataTable
    Dim keyValueList As ArrayList
    Dim keyColumns As ArrayList
    Dim col As String
    Dim keyValues As Object()
    Dim destRowMain As DataRow
    Dim destTableNew As DataTable

    keyValueList = New ArrayList
    keyColumns = New ArrayList
    destTableNew = tbl.Clone
    Try
      destTableNew.Clear()

      For Each col In groupCols
        keyColumns.Add(destTableNew.Columns(col))
      Next
      ' Making the group columns the primary key lets Rows.Contains and Rows.Find locate a group
      ' in one lookup. It also forbids nulls in those columns, so a source row with DBNull in a
      ' group column throws on Rows.Add and the exception reaches the caller.
      destTableNew.PrimaryKey = CType(keyColumns.ToArray(GetType(System.Data.DataColumn)), _
                                       System.Data.DataColumn())
      For Each sourceRowMain As DataRow In tbl.Rows
        keyValueList.Clear()
        ' Key values are gathered in groupCols order, the same order as the primary key columns,
        ' which Contains and Find require.
        For j As Integer = 0 To groupCols.GetLength(0) - 1
          keyValueList.Add(sourceRowMain.Item(groupCols(j)))
        Next
        keyValues = keyValueList.ToArray()
        If destTableNew.Rows.Contains(keyValues) = False Then
          destRowMain = destTableNew.NewRow
          ' Copies by column position, relying on the clone having the same column order as tbl.
          For j As Integer = 0 To tbl.Columns.Count - 1
            destRowMain.Item(j) = sourceRowMain.Item(j)
          Next
          destTableNew.Rows.Add(destRowMain)
        Else
          Dim destRow As DataRow = destTableNew.Rows.Find(keyValues)
          For j As Integer = 0 To destTableNew.Columns.Count - 1
            If destTableNew.Columns(j).ColumnName = SumCol.ColumnName Then
              ' The + works on Object values through late binding, so SumCol must hold numbers;
              ' the running total stays in the group's row.
              destRow.Item(destTableNew.Columns(j).ColumnName) = destRow.Item(destTableNew.Columns(j).ColumnName) + sourceRowMain.Item(destTableNew.Columns(j).ColumnName)
            Else
              ' Every non-sum column, key columns included, is overwritten with the current row's
              ' value, which is why the last row of a group wins.
              destRow.Item(destTableNew.Columns(j).ColumnName) = sourceRowMain.Item(destTableNew.Columns(j).ColumnName)
            End If
          Next
        End If
      Next
      ' The key is removed so the returned table accepts later rows with repeated group values.
      destTableNew.PrimaryKey = Nothing
    Catch ex As Exception
      Throw
    End Try
    Return destTableNew
  End Function

  ''' <summary>
  ''' Връща знака за дадена операция
  ''' </summary>
  ''' <param name="OperType">Тип на операцията</param>
  ''' <returns>Знака за операцията</returns>
  ''' <remarks></remarks>
  Public Function OP_GetOperationSign(ByVal OperType As TOperType) As Integer
    ' Returns the direction an operation moves stock: +1 for receipts, -1 for issues, and 0 for
    ' consignment accounting, requests and offers. The supplier consignment types mirror the
    ' customer ones, so given by supplier is +1 and returned to supplier is -1. Any type without a
    ' case, such as Proform or Order, returns 0, the Integer default.
    Select Case OperType
      Case TOperType.Delivery
        Return 1
      Case TOperType.Sale
        Return -1
      Case TOperType.Waste, TOperType.WriteOut
        Return -1
      Case TOperType.Revision
        Return 1
      Case TOperType.ProduceIn
        Return -1
      Case TOperType.ProduceOut
        Return 1
      Case TOperType.TransferIn
        Return 1
      Case TOperType.TransferOut
        Return -1
      Case TOperType.ConsigGive
        Return -1
      Case TOperType.ConsigAccounting
        Return 0
      Case TOperType.ConsigReturn
        Return 1
      Case TOperType.ConsigGiveBySupplier
        Return 1
      Case TOperType.ConsigAccountingBySupplier
        Return 0
      Case TOperType.ConsigReturnBySupplier
        Return -1
      Case TOperType.ConsigTake
        Return 1
      Case TOperType.Request
        Return 0
      Case TOperType.Offer
        Return 0
    End Select
  End Function

  Public Enum OSVersion As Byte
    Unknown
    Windows95
    Windows98
    Windows98SE
    WindowsMe
    WindowsNT351
    WindowsNT4
    Windows2K
    WindowsXP
    Windows2K3
    WindowsVista
    Windows7
    Windows8
    Windows81
    Windows10
  End Enum

  ''' <summary>
  ''' Връща версията на операционната система
  ''' </summary>
  ''' <returns>Връща версията на Windows</returns>
  ''' <remarks></remarks>
  Public Function GetOSVersion() As OSVersion
    ' Classifies Environment.OSVersion by platform and version: the Win32Windows family by minor
    ' number, the NT family by major and then minor number. For example 6.1 gives Windows7 and
    ' 10.0 gives Windows10. Any other combination, including a higher major number, yields
    ' Unknown. WriteError puts the result into every log entry.
    Dim ver As OperatingSystem = Environment.OSVersion
    Dim osVer As OSVersion
    With ver
      Select Case .Platform
        Case PlatformID.Win32Windows
          Select Case .Version.Minor
            Case 0
              osVer = OSVersion.Windows95
            Case 10
              If .Version.Revision.ToString = "2222A" Then
                osVer = OSVersion.Windows98SE
              Else
                osVer = OSVersion.Windows98
              End If
            Case 90
              osVer = OSVersion.WindowsMe
            Case Else
              osVer = OSVersion.Unknown
          End Select
        Case PlatformID.Win32NT
          Select Case .Version.Major
            Case 3
              osVer = OSVersion.WindowsNT351
            Case 4
              osVer = OSVersion.WindowsNT4
            Case 5
              Select Case .Version.Minor
                Case 0
                  osVer = OSVersion.Windows2K
                Case 1
                  osVer = OSVersion.WindowsXP
                Case 2
                  osVer = OSVersion.Windows2K3
                Case Else
                  osVer = OSVersion.Unknown
              End Select
            Case 6
              Select Case .Version.Minor
                Case 0
                  osVer = OSVersion.WindowsVista
                Case 1
                  osVer = OSVersion.Windows7
                Case 2
                  osVer = OSVersion.Windows8
                Case 3
                  osVer = OSVersion.Windows81
                Case Else
                  osVer = OSVersion.Unknown
              End Select
            Case 10
              Select Case .Version.Minor
                Case 0
                  osVer = OSVersion.Windows10
                Case Else
                  osVer = OSVersion.Unknown
              End Select
            Case Else
              osVer = OSVersion.Unknown
          End Select
        Case Else
          osVer = OSVersion.Unknown
      End Select
    End With
    Return osVer
  End Function

  ''' <summary>
  ''' Replaces "%1", "%2" and so on with the parameters in order, so "Doc %1 of %2" with "5" and "9"
  ''' gives "Doc 5 of 9". With no parameters GetUpperBound returns -1, the loop does not run and the
  ''' text comes back unchanged; a placeholder without a matching parameter stays as written.
  ''' </summary>
  Public Function GetResStringWithParams(ByVal ResourceString As String, ByVal ParamArray Parameters As String()) As String
    Dim i As Integer

    For i = 1 To 1 + Parameters.GetUpperBound(0)
      'The parameters are "called" in the order they are specified, i.e %1,%2,%3 etc.
      ResourceString = ResourceString.Replace("%" & i.ToString(), Parameters(i - 1))
    Next

    Return ResourceString
  End Function

  ''' <summary>
  ''' Rounds half away from zero: the number is scaled, moved 0.5 in the direction of its own sign
  ''' and truncated by Fix. With two digits, 2.345 becomes 234.5 + 0.5 = 235 and returns 2.35, while
  ''' -2.345 returns -2.35. Math.Sign(0) is 0, so zero stays zero.
  ''' </summary>
  Public Function MIRound(Number As Double, Optional NumDigitsAfterDecimal As Integer = 0) As Double
    Return Fix(Number * 10 ^ NumDigitsAfterDecimal + 0.5 * Math.Sign(Number)) / 10 ^ NumDigitsAfterDecimal
  End Function

  ''' <summary>
  ''' Parse calculated number regardless of current-user culture settings.
  ''' </summary>
  ''' <param name="s">The string to be parsed.</param>
  ''' <param name="result">The value of converting s.</param>
  ''' <returns>True if parsing was successful, False otherwise. If method returns false, result is set to zero.</returns>
  Public Function MINumericParse(ByVal s As String, ByRef result As Double) As Boolean
    ' NumberStyles.Any with the invariant culture accepts a sign, comma thousands separators, a
    ' period as the decimal point, an exponent and surrounding spaces. So "1,234.5" parses as
    ' 1234.5 whatever the user's regional settings are.
    Return Double.TryParse(s, Globalization.NumberStyles.Any, Globalization.NumberFormatInfo.InvariantInfo, result)
  End Function

  Public Function MI_IsNumber(s As String) As Boolean
    ' True only for one or more digits and nothing else, so signs, decimal points, spaces and the
    ' empty string all give False; \d also matches digits of other scripts.
    Return Regex.IsMatch(s, "^\d+$")
  End Function

  ''' <summary>
  ''' Rounds a selected number up to selected decimal places.
  ''' </summary>
  Public Function MIRoundUp(ByVal dblValue As Double, ByVal intDecPlaces As Integer) As Double
    ' Rounds toward positive infinity by negating, taking the floor and negating back. With 2
    ' places, 1.231 becomes floor(-123.1) = -124 and returns 1.24, while -1.239 becomes
    ' floor(123.9) = 123 and returns -1.23. factor is CInt(10 ^ places), so more than 9 places
    ' overflows Integer.
    Dim factor As Integer = CInt(10 ^ intDecPlaces)
    Return Decimal.Floor(CDec(dblValue * -factor)) / -factor
  End Function

  ''' <summary>
  ''' Math.Round sends halves to the even neighbour, so 450 with power 2 gives 4.5, rounds to 4 and
  ''' returns 400, while 550 returns 600; power 0 simply rounds to a whole number.
  ''' </summary>
  Public Function MIRoundOff(ByVal number As Double, ByVal power As Integer) As Integer
    ' NOTE: use this function for round hundreds ex. NUBER=455 -> RESULT=500
    Return CInt(CInt(Math.Round(number / (10 ^ power))) * 10 ^ power)
  End Function

  ''' <summary>
  ''' Проверява системата за наличие на инсталиран принтер.
  ''' </summary>
  ''' <returns>
  ''' Връща TRUE в случай, че в системата има инсталиран поне един принтер,
  ''' в противен случай връща FALSE.
  ''' </returns>
  Public Function IsPrinterAvailable() As Boolean
    If PrinterSettings.InstalledPrinters.Count > 0 Then
      Return True
    Else
      Return False
    End If
  End Function

  Public Function IsNullOrWhiteSpace(ByRef s As String) As Boolean
    ' Whitespace-only strings count as empty because Trim removes spaces, tabs and line breaks
    ' before the length test; s is ByRef but never changed.
    If String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0 Then
      Return True
    Else
      Return False
    End If
  End Function

  Public Function IsValidEmail(ByRef email As String) As Boolean
    ' Validity is whatever System.Net.Mail.MailAddress accepts, with a FormatException meaning
    ' invalid. That parser also accepts a display name followed by an address in angle brackets,
    ' so such text returns True.
    If IsNullOrWhiteSpace(email) Then Return False

    Try
      Dim m As New System.Net.Mail.MailAddress(email)
    Catch ex As FormatException
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Serialize an object into a XML-formated string.
  ''' </summary>
  ''' <typeparam name="T">The type of the input object.</typeparam>
  ''' <param name="toSerialize">The input object which to be serialized.</param>
  ''' <returns>XML-formatted string or empty string in case of error.</returns>
  Public Function XMLSerialize(Of T)(ByVal toSerialize As T) As String
    ' Serializes by the object's runtime type, so a derived instance passed as its base type is
    ' written with all its own members. StringWriter reports UTF-16, which is why the XML
    ' declaration reads utf-16. Any failure, including a Nothing argument, returns String.Empty.
    Try
      Dim xmlSerializer As New Xml.Serialization.XmlSerializer(toSerialize.GetType())

      Using writer As New StringWriter()
        xmlSerializer.Serialize(writer, toSerialize)
        Return writer.ToString()
      End Using
    Catch ex As Exception
    End Try

    Return String.Empty
  End Function

  ''' <summary>
  ''' Serialize an object into a XML-formated string whose declaration names UTF-8, for sending
  ''' as UTF-8 bytes.
  ''' </summary>
  Public Function XMLSerializeUTF8(Of T)(ByVal toSerialize As T) As String
    ' Only the declaration text changes; the string is still UTF-16 in memory, and encoding it to
    ' UTF-8 bytes is left to the caller. An empty result from a failed serialization passes
    ' through unchanged.
    Return XMLSerialize(toSerialize).Replace("encoding=""utf-16""", "encoding=""utf-8""")
  End Function

  ''' <summary>
  ''' Deserialize XML-formated string to object.
  ''' </summary>
  ''' <typeparam name="T">The type of returning object.</typeparam>
  ''' <param name="toDeserialize">The xml-formatted string.</param>
  ''' <returns>Deserialized new object in case of error returns default(Of T) object.</returns>
  Public Function XMLDeserialize(Of T As New)(ByVal toDeserialize As String) As T
    ' Any failure, including malformed XML or a root element that does not match T, returns a new
    ' T from its parameterless constructor rather than Nothing. A failed parse therefore looks
    ' like an empty object to the caller.
    Try
      Dim xmlSerializer As New Xml.Serialization.XmlSerializer(GetType(T))

      Using reader As New StringReader(toDeserialize)
        Return CType(xmlSerializer.Deserialize(reader), T)
      End Using
    Catch ex As Exception
    End Try

    Return New T
  End Function

  ''' <summary>
  ''' Зашира низ предавайки го като параметър за използване в SQL заявки
  ''' </summary>
  ''' <param name="SQLString">Низ, който трябва да бъде заширен</param>
  ''' <returns>Заширения низ</returns>
  ''' <remarks></remarks>
  Public Function QualifySQL(ByVal SQLString As String) As String
    ' Removes, rather than escapes, every character listed in InvChars, building the result one
    ' character at a time. "O'Neil [x] 5%" comes back as "ONeil x 5", and the hyphen, which is not
    ' listed, is kept.
    Dim SQLQualified As String = "", ch As String = ""
    Dim InvChars As String = "'><#$&{}[]%*"
    'и да остане само "-"
    Dim i As Integer
    ' And remove all funny chars first
    For i = 0 To SQLString.Length - 1
      ch = SQLString.Substring(i, 1)
      If InvChars.IndexOf(ch) <> -1 Then ch = ""
      SQLQualified = SQLQualified & ch
    Next

    Return SQLQualified
  End Function

  ''' <summary>
  ''' Зашира наименование на колона от SQL заявка
  ''' </summary>
  ''' <param name="SQLString">Низ, който трябва да бъде заширен</param>
  ''' <returns>Заширения низ</returns>
  ''' <remarks></remarks>
  Public Function QualifySQLAllias(ByVal SQLString As String) As String
    ' Same stripping as QualifySQL with "!", ";" and "." added, so an alias such as "Sum.Total;"
    ' becomes "SumTotal".
    Dim SQLQualified As String = "", ch As String = ""
    Dim InvChars As String = "'><#$&{}[]%*!;."
    Dim i As Integer
    ' And remove all funny chars first
    For i = 0 To SQLString.Length - 1
      ch = SQLString.Substring(i, 1)
      If InvChars.IndexOf(ch) <> -1 Then ch = ""
      SQLQualified = SQLQualified & ch
    Next

    Return SQLQualified
  End Function

  ''' <summary>
  ''' Зашира подадения низ за използвания в Data.DataTable.RowFilter
  ''' </summary>
  ''' <param name="filter">Филтъра, който трябва да бъде заширен</param>
  Public Function QualifyRowFilter(ByVal filter As String) As String
    ' Prepares text for DataView and DataTable row filters. "*", "%" and "[" are wrapped in
    ' brackets so LIKE patterns match them literally, and each single quote is doubled for string
    ' literals. Example: "50% o'k" becomes "50[%] o''k".
    Dim qualifiedString As String = filter

    ' Маскиране на специални символи с '['и на един символ ']'
    qualifiedString = Regex.Replace(filter, "([\*])|([\%])|([\[])", "[$1$2$3]")

    ' Маскиране на единичната кавичка с втора единична кавичка
    qualifiedString = Regex.Replace(qualifiedString, "([\'])", "'$1")

    Return qualifiedString
  End Function

  ''' <summary>
  ''' Прави замяна в SQL низово не и връща получените низ
  ''' </summary>
  ''' <param name="SQL">SQL низ</param>
  ''' <param name="Clause">String - Клауза, който се заменя в низ SQL</param>
  ''' <param name="ReplStr">Низ за заменение на Clause-а extends in SQL</param>
  ''' <returns>Връща String - Получения модифициран низ SQL</returns>
  ''' <remarks></remarks>
  Public Function ReplaceSQL(ByVal SQL As String, ByVal Clause As String, ByVal ReplStr As String) As String
    ' Replaces the body of one clause of a SELECT statement. First the first-found spelling of
    ' each keyword is replaced by its uppercase form. Then the text after the named clause, up to
    ' the next later keyword in the list, is swapped for ReplStr. Example: clause "where" with
    ' ReplStr "y=2" on "select a from t where x=1 order by a" gives "SELECT a FROM t WHERE y=2
    ' ORDER BY a". Empty SQL or Clause, or a clause not found in SQL, returns "".
    Dim Ptr As Integer
    Dim Clauses As String() = New String() {"SELECT", "FROM", "LEFT JOIN", "RIGHT JOIN", "WHERE", "GROUP BY", "ORDER BY"}
    Dim TmpSQL As String
    Dim tmpPtr As Integer
    Dim TmpPtr2 As Integer

    If SQL = "" Or Clause = "" Then Return ""

    Clause = Clause.ToUpperInvariant()
    TmpSQL = SQL.ToUpperInvariant()

    ' We cannot search anything else than these clauses
    For Ptr = 0 To Clauses.Length - 1
      tmpPtr = TmpSQL.IndexOf(Clauses(Ptr))
      ' String.Replace changes every occurrence of that exact spelling, so the same letters inside
      ' names or literals are uppercased as well.
      If tmpPtr > -1 Then SQL = SQL.Replace(SQL.Substring(tmpPtr, Clauses(Ptr).Length), Clauses(Ptr))
    Next

    Ptr = 0

    ' Finds the clause's position in the keyword list; only the keywords after it are candidates
    ' for where its text ends.
    While Clause <> Clauses(Ptr) And Ptr < Clauses.Length - 1
      Ptr = Ptr + 1
    End While

    If Ptr > Clauses.Length - 1 Then
      Return ""
    End If

    tmpPtr = SQL.IndexOf(Clause)

    If tmpPtr < 0 Then
      Return ""
    Else
      ' With a replacement the keyword stays and only the text after it is replaced; with an empty
      ' ReplStr the keyword is removed together with its text.
      If ReplStr <> "" Then
        tmpPtr = tmpPtr + Clause.Length
      End If
    End If

    TmpPtr2 = SQL.Length

    ' First we locate the end of the clause
    For Ptr = Ptr + 1 To Clauses.Length - 1
      TmpPtr2 = SQL.IndexOf(Clauses(Ptr))
      If TmpPtr2 < 0 Then
        TmpPtr2 = SQL.Length
      End If
      If TmpPtr2 <> SQL.Length Then
        Exit For
      End If
    Next

    ' The ending keyword must lie after the start of the replaced text; otherwise "" is returned.
    If TmpPtr2 <= tmpPtr Then
      Return ""                 ' This is imposible!
    End If

    TmpSQL = SQL.Substring(TmpPtr2, SQL.Length - TmpPtr2)

    Return SQL.Substring(0, tmpPtr) & " " & ReplStr & " " & TmpSQL
  End Function

  Public Function SystemDTFI() As DateTimeFormatInfo
    ' to get the current system's DateTimeFormatInfo, I could
    ' use the current thread's and do CurrentCulture sort of thing
    ' or just CultureInfo.CurrentCulture.DateTimeFormat,
    ' instead I just query the current thread.
    Return System.Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat
  End Function

  ''' <summary>
  ''' Moves each character between "А" and "я" down by 64 through Asc and Chr, which both work in
  ''' the system ANSI code page; all other characters pass through unchanged.
  ''' </summary>
  Public Function Xlat(ByVal s As String) As String
    Dim c As String
    Dim i As Integer
    Dim ts As String = ""

    For i = 0 To s.Length - 1
      c = s.Substring(i, 1)
      If c >= "А" And c <= "я" Then
        ts = ts & Chr(Asc(c) - 64)
      Else
        ts = ts & c
      End If
    Next
    Xlat = ts
  End Function

  ''' <summary>
  ''' Appends one entry to a log file named after the entry assembly's main module, in the folder
  ''' from GetApplicationDataPath. The entry holds the OS version, the time, the build version, the
  ''' module, the given method name, the message and a 100-dash separator. Failures while opening or
  ''' writing the file are swallowed.
  ''' </summary>
  Public Sub WriteError(ByVal Ex As Exception, ByVal Method As String)
    ' -----------------------------------------------------------------------------
    ' This method writes the error log to application_folder\application_name.LOG
    ' -----------------------------------------------------------------------------
    Dim body As String
    Dim buildVersion As String
    Dim an As Reflection.AssemblyName = Reflection.Assembly.GetEntryAssembly.GetName()
    'this code build Build version info*******
    Dim log As StreamWriter
    buildVersion = ""
    buildVersion = buildVersion & " " & an.Version.Major.ToString
    buildVersion = buildVersion & "." & an.Version.Minor.ToString("00")
    buildVersion = buildVersion & "." & an.Version.Build.ToString("000") & " "
    buildVersion = buildVersion & "(Build " & an.Version.Revision.ToString() & ")"
    body = ""
    body = body & "User OS Version: " & GetOSVersion.ToString() & ControlChars.NewLine
    body = body & "Date & Time: " & Format$(Now(), "dd.MM.yyyy hh:mm:ss") & ControlChars.NewLine
    body = body & "Build version: " & buildVersion & ControlChars.NewLine
    ' TargetSite is Nothing for an exception that was created but never thrown, and the module
    ' line is then left out.
    If Not Ex.TargetSite Is Nothing Then _
       body = body & "Module name: " & Ex.TargetSite.ReflectedType.Module.Name & ControlChars.NewLine
    body = body & "Method name: " & Method & ControlChars.NewLine
    body = body & "Exception: " & Ex.Message.ToString() & ControlChars.NewLine
    body = body & StrDup(100, "-") & ControlChars.NewLine

    Try
      Dim module_name As String = "Telbebex Warehouse.exe"

      If Not Assembly.GetEntryAssembly() Is Nothing Then
        module_name = Assembly.GetEntryAssembly().ManifestModule.Name
      End If

      ' StreamWriter with append True adds to the existing file and creates it when missing.
      log = New StreamWriter(Path.Combine(GetApplicationDataPath(), _
       module_name + ".Log"), True)
      log.WriteLine(body)
      log.Close()
    Catch
    End Try

  End Sub

  ''' <summary>
  ''' Освобождава паметта хванати от DataSet.
  ''' </summary>
  ''' <param name="dsDoomed">Проверяван DataSet</param>
  ''' <remarks></remarks>
  Public Sub DataDispose(ByRef dsDoomed As DataSet)
    ' Tears a DataSet down table by table and then sets the caller's variable to Nothing, since
    ' the parameter is ByRef. An error is logged and stops the teardown where it happened.
    If Not dsDoomed Is Nothing Then
      Try
        ' Always works on Tables(0): the DataTable overload removes the table from this set, so
        ' the next table moves to index 0, and the loop runs once per table counted at the start.
        For Table As Integer = 0 To dsDoomed.Tables.Count - 1
          ' Освобождаване на изгледа
          dsDoomed.Tables.Item(0).DefaultView.Dispose()
          ' Освобождаване на таблицата
          DataDispose(dsDoomed.Tables.Item(0))
        Next Table
        ' Освобождаване на DataSet
        dsDoomed.Clear()
        System.GC.ReRegisterForFinalize(dsDoomed)
        dsDoomed.Dispose()
        dsDoomed = Nothing
      Catch Ex As Exception
        WriteError(Ex, "DataDispose(DataSet())")
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Освобождава паметта хванати от DataTable.
  ''' </summary>
  ''' <param name="dtDoomed">Проверяван DataTable</param>
  ''' <remarks></remarks>
  Public Sub DataDispose(ByRef dtDoomed As DataTable)
    ' Detaches relations and constraints, clears the rows and column expressions, removes the
    ' columns, disposes the table and finally takes it out of its DataSet. The order matters: a
    ' unique constraint still used by a relation cannot be removed, and a column that another
    ' column's Expression refers to cannot be removed.
    If Not dtDoomed Is Nothing Then
      Try
        If Not dtDoomed.DataSet Is Nothing Then
          ' Clearing the set's relations affects every table in it, and the constraints of the
          ' other tables are cleared too, so disposing one table strips the foreign keys of its
          ' siblings.
          If dtDoomed.DataSet.Relations.Count > 0 Then
            dtDoomed.DataSet.Relations.Clear()
            For Each drChk As DataTable In dtDoomed.DataSet.Tables
              If drChk.TableName <> dtDoomed.TableName Then
                If drChk.Constraints.Count > 0 Then drChk.Constraints.Clear()
              End If
            Next drChk
          End If
        End If
        dtDoomed.Clear()
        If dtDoomed.Constraints.Count > 0 Then dtDoomed.Constraints.Clear()
        For Column As Integer = 0 To dtDoomed.Columns.Count - 1
          ' All expressions are emptied before any column is removed, which avoids the error
          ' raised when removing a column an expression still refers to.
          dtDoomed.Columns.Item(Column).Expression = String.Empty
        Next Column
        For Column As Integer = 0 To dtDoomed.Columns.Count - 1
          ' Index 0 each time, because the DataColumn overload removes the column from the table
          ' and the next one moves to the front.
          DataDispose(dtDoomed.Columns.Item(0)) ' Освобождаване на DataCoumn
        Next Column
        System.GC.ReRegisterForFinalize(dtDoomed) ' Освобождаване на DataTable
        dtDoomed.Dispose()
        If Not dtDoomed.DataSet Is Nothing Then
          ' Removal from the DataSet comes last; the DataSet overload relies on it to bring the
          ' next table to index 0.
          dtDoomed.DataSet.Tables.Remove(dtDoomed)
        End If
      Catch Ex As Exception
        WriteError(Ex, "DataDispose(DataTable(*" & dtDoomed.TableName & "*))")
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Освобождава DataColumn-ове.
  ''' </summary>
  ''' <param name="dcDoomed">Проверяван масив от DataColumn-ове</param>
  ''' <remarks></remarks>
  Public Sub DataDispose(ByRef dcDoomed As DataColumn())
    ' Frees each column in the array and then sets the caller's array variable to Nothing.
    If Not dcDoomed Is Nothing Then
      Try
        Dim Column As DataColumn
        For Each Column In dcDoomed
          ' Освобождаване на DataCoumn
          DataDispose(Column)
        Next Column
        dcDoomed = Nothing
      Catch Ex As Exception
        WriteError(Ex, "DataDispose(DataColumn())")
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Освобождава един DataColumn.
  ''' </summary>
  ''' <param name="dcDoomed">Проверяван DataColumn.</param>
  ''' <remarks></remarks>
  Public Sub DataDispose(ByRef dcDoomed As DataColumn)
    ' Disposes the column and removes it from its table; a column that belongs to no table makes
    ' dcDoomed.Table fail, which is caught and logged.
    If Not dcDoomed Is Nothing Then
      Try
        System.GC.ReRegisterForFinalize(dcDoomed)
        dcDoomed.Dispose()
        dcDoomed.Table.Columns.Remove(dcDoomed)
      Catch Ex As Exception
        WriteError(Ex, "DataDispose(DataColumn(*" & dcDoomed.Caption & "*)")
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Освобождава един DataView.
  ''' </summary>
  ''' <param name="dvDoomed">Проверяван DataView.</param>
  ''' <remarks></remarks>
  Public Sub DataDispose(ByRef dvDoomed As DataView)
    ' Unlike the other overloads there is no Try, so an exception here reaches the caller.
    If Not dvDoomed Is Nothing Then
      System.GC.ReRegisterForFinalize(dvDoomed)
      dvDoomed.Dispose()
    End If
  End Sub

  ''' <summary>
  ''' Must run before any MillimetresToPixels call: until then both ratios are 0 and every
  ''' conversion returns 0. At 120 DPI each ratio becomes 1.25.
  ''' </summary>
  Public Sub InitDpi(g As Graphics)
    DpiXRatio = g.DpiX / DefaultDpiX
    DpiYRatio = g.DpiY / DefaultDpiY
  End Sub

  ''' <summary>
  ''' Връща IP адреса за текущия компютър.
  ''' </summary>
  ''' <returns>В случай, че не може да го получи връща "NA" в противен случай IP адреса.</returns>
  Public Function GetComputerIP() As String
    ' Starts with DefaultLot ("NA") and keeps it unless a usable address turns up.
    Dim toReturn As String = DefaultLot

    Try
      ' Resolves this machine's own name and takes the first IPv4 address in the returned order;
      ' IPv6 entries are skipped, and DNS errors leave the "NA" result.
      Dim hostAddresses As Net.IPAddress() = Net.Dns.GetHostAddresses(My.Computer.Name)
      If Not hostAddresses Is Nothing Then
        If hostAddresses.Length > 0 Then
          For Each address As Net.IPAddress In hostAddresses
            If address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
              If Regex.Match(address.ToString(), "\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}").Success = True Then
                toReturn = address.ToString()
                Exit For
              End If
            End If
          Next
        End If
      End If
    Catch
    End Try

    Return toReturn
  End Function

  ''' <summary>
  ''' Връща пътя, където се съхраняват данните за приложението.
  ''' </summary>
  ''' <returns>Път до директорията.</returns>
  Public Function GetApplicationDataPath() As String
    ' The folder is computed and created only while the cache is empty; later calls return the
    ' cached path without checking that the folder still exists.
    If String.IsNullOrEmpty(_appDataPath) Then
      _appDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), _
                                 "Telbebex\Warehouse Pro")

      If Not Directory.Exists(_appDataPath) Then
        Directory.CreateDirectory(_appDataPath)
      End If
    End If

    Return _appDataPath
  End Function

  ''' <summary>
  ''' Обфускира паролата. 
  ''' </summary>
  ''' <param name="originalPassword">The original password.</param>
  ''' <returns>Обфусциран сринг.</returns>
  Public Function GetObfuscatedPassword(ByVal originalPassword As String) As String
    ' Adds each character's zero-based position to its character code, so "abc" becomes "ace";
    ' GetOriginalPassword subtracts the same offsets.
    Dim index As Integer
    Dim toReturn As New StringBuilder

    For Each ch In originalPassword.ToCharArray()
      toReturn.Append(Chr(Asc(ch) + index))
      index += 1
    Next

    Return toReturn.ToString()
  End Function

  ''' <summary>
  ''' Деобфускира паролата. 
  ''' </summary>
  ''' <param name="obfuscatedPassword">Обфусцирания текст.</param>
  ''' <returns>Оригиналния текст.</returns>
  Public Function GetOriginalPassword(ByVal obfuscatedPassword As String) As String
    Dim index As Integer
    Dim toReturn As New StringBuilder

    For Each ch In obfuscatedPassword.ToCharArray()
      toReturn.Append(Chr(Asc(ch) - index))
      index += 1
    Next

    Return toReturn.ToString()
  End Function

  ''' <summary>
  ''' Връща стойността от TLanguage.
  ''' </summary>
  ''' <param name="languageAbbreviation">Абривиатура на езика.</param>
  ''' <returns>Връща стойността от TLanguage.</returns>
  Public Function GetLanguageByTwoLetterISOLanguageName(ByVal languageAbbreviation As String) As TLanguage
    ' Uppercases the code and maps it to a language. Any code without a case, including the empty
    ' string, gives English. The codes match the two-letter prefixes GetCultureName produces, with
    ' "ZU" standing for EnglishUS.
    Select Case languageAbbreviation.ToUpper()
      Case "EN"
        Return TLanguage.English

      Case "DE"
        Return TLanguage.German

      Case "EL"
        Return TLanguage.Greek

      Case "BG"
        Return TLanguage.Bulgarian

      Case "ES"
        Return TLanguage.Spanish

      Case "HY"
        Return TLanguage.Armenian

      Case "KA"
        Return TLanguage.Georgian

      Case "PL"
        Return TLanguage.Polish

      Case "RO"
        Return TLanguage.Romanian

      Case "RU"
        Return TLanguage.Russian

      Case "SQ"
        Return TLanguage.Albanian

      Case "SR"
        Return TLanguage.Serbian

      Case "TR"
        Return TLanguage.Turkish

      Case "UK"
        Return TLanguage.Ukrainian

      Case "ZU"
        Return TLanguage.EnglishUS
      Case "LV"
        Return TLanguage.Latvian
      Case "FI"
        Return TLanguage.Finnish
      Case "AR"
        Return TLanguage.Arabic
      Case "TK"
        Return TLanguage.Turkmen
      Case Else
        Return TLanguage.English
    End Select
  End Function

  Public Enum OperatorLockMode
    None
    OperatorOnly
    OperatorAndLocation
  End Enum

  Public Enum CheckUserOperation
    Login
    Change
  End Enum

#Region "FormatDataGridView"

  ''' <summary>
  ''' Aligns text in the headers and sets minimum size of DataGridView control columns.
  ''' </summary>
  ''' <param name="dgView">A reference for DataGridView object.</param>
  Public Sub DataGridViewSetColumnHeadersWidth(ByRef dgView As DataGridView, Optional ByVal isFillWeight As Boolean = True)
    ' For every column the minimum width becomes the width of its widest single header word plus
    ' 13 pixels, and it is never lowered below its earlier value. A header may therefore wrap
    ' between words, but no word is clipped; "Total quantity" with words measuring 40 and 55
    ' pixels gets at least 68.
    Dim graph As Graphics = dgView.CreateGraphics()
    Dim width As Integer
    Dim maxWidth As Integer = 0

    ' AutoSize header height lets the wrapped header lines fit.
    dgView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize


    For Each column As DataGridViewColumn In dgView.Columns
      If isFillWeight Then
        ' With isFillWeight each column's fill weight is its preferred header width, so in fill
        ' mode the space is shared in proportion to header length.
        column.FillWeight = CSng(column.GetPreferredWidth(DataGridViewAutoSizeColumnMode.ColumnHeader, True))
      End If

      maxWidth = 0
      For Each word As String In column.HeaderText.Split(" "c)
        width = CInt(graph.MeasureString(word, dgView.ColumnHeadersDefaultCellStyle.Font).Width()) + 13
        maxWidth = If(width > maxWidth, width, maxWidth)
      Next
      column.MinimumWidth = If(maxWidth > column.MinimumWidth, maxWidth, column.MinimumWidth)
    Next
  End Sub

  ''' <summary>
  ''' Pushes the cell onto the shared focus stack unless the top entry is the same cell, compared by
  ''' hash code, so repeated focus on one cell adds a single entry. When the top entry is not a
  ''' cell, nothing is pushed. ControlOnFocus exposes this same stack.
  ''' </summary>
  Public Sub DataGridViewControlOnFocusPush(ByRef currentCell As DataGridViewCell)
    Try
      If m_ControlOnFocus.Count > 0 Then
        If TypeOf m_ControlOnFocus.Peek Is DataGridViewCell Then
          If currentCell.GetHashCode <> CType(m_ControlOnFocus.Peek, DataGridViewCell).GetHashCode Then
            m_ControlOnFocus.Push(currentCell)
          End If
        End If
      Else
        m_ControlOnFocus.Push(currentCell)
      End If
    Catch ex As Exception
      WriteError(ex, "CommonModule.DataGridViewControlOnFocusPush")
    End Try
  End Sub

#End Region

  ''' <summary>
  ''' Връща ID за съответната държава.
  ''' </summary>
  ''' <param name="country"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetDeviceManagerCountryID(ByVal country As TCountry) As Integer
    ' Translates a TCountry value into a different numbering. For example Kenya is 2 in TCountry
    ' but 3 here, Romania is 3 there but 2 here, and Universal becomes 99. A value outside the
    ' enum returns 0, the same as Bulgaria.
    Select Case country
      Case TCountry.Bulgaria
        Return 0
      Case TCountry.Russia
        Return 1
      Case TCountry.Romania
        Return 2
      Case TCountry.Kenya
        Return 3
      Case TCountry.Malta
        Return 4
      Case TCountry.Greece
        Return 5
      Case TCountry.Cyprus
        Return 6
      Case TCountry.Moldova
        Return 7
      Case TCountry.Kazakhstan
        Return 8
      Case TCountry.USA
        Return 9
      Case TCountry.Canada
        Return 10
      Case TCountry.Belarus
        Return 11
      Case TCountry.Armenia
        Return 12
      Case TCountry.Germany
        Return 13
      Case TCountry.Spain
        Return 14
      Case TCountry.Mexico
        Return 15
      Case TCountry.Turkey
        Return 16
      Case TCountry.Austria
        Return 17
      Case TCountry.Ukraine
        Return 18
      Case TCountry.Tanzania
        Return 19
      Case TCountry.SouthAfrica
        Return 20
      Case TCountry.Azerbaijan
        Return 21
      Case TCountry.Poland
        Return 22
      Case TCountry.Rwanda
        Return 23
      Case TCountry.UAE
        Return 24
      Case TCountry.Cuba
        Return 25
      Case TCountry.Zambia
        Return 26
      Case TCountry.UnitedKingdom
        Return 27
      Case TCountry.Latvia
        Return 28
      Case TCountry.Oman
        Return 29
      Case TCountry.Kyrgyzstan
        Return 30
      Case TCountry.Finland
        Return 31
      Case TCountry.SaudiArabia
        Return 32
      Case TCountry.Turkmenistan
        Return 33
      Case TCountry.Georgia
        Return 34
      Case TCountry.Kuwait
        Return 35
      Case TCountry.Bahrain
        Return 36
      Case TCountry.Nigeria
        Return 37
      Case TCountry.Uzbekistan
        Return 38
      Case TCountry.Uganda
        Return 39
      Case TCountry.Malawi
        Return 40
      Case TCountry.Universal
        Return 99
    End Select
  End Function

  ''' <summary>
  ''' Проверява валидността на потребителския код при Регламент 18.
  ''' </summary>
  ''' <param name="code"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function Regulation18ValidateUserCode(ByVal isRegulation18 As Boolean, ByVal code As String) As Boolean
    ' With the Regulation 18 flag set, the code must be 1 to 4 characters of digits and uppercase
    ' Latin letters, so "A12" passes while "a12" and "ABCDE" fail. With the flag clear every code
    ' passes.
    If isRegulation18 Then
      If code.Length <= 0 OrElse code.Length >= 5 OrElse Not Regex.IsMatch(code, "^[0-9A-Z]*$") Then
        Return False
      End If
    End If

    Return True
  End Function

  ''' <summary>
  ''' Проверява валидността на потребителското име при Регламент 18.
  ''' </summary>
  ''' <param name="name"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function Regulation18ValidateUserName(ByVal isRegulation18 As Boolean, ByVal name As String) As Boolean
    ' With the flag set the name must contain three whitespace-separated words. The pattern is not
    ' anchored, so names with more words also pass. Exit Function returns the Boolean default
    ' False.
    If isRegulation18 AndAlso Not Regex.IsMatch(name, "([^\s]+)[\s]+([^\s]+)[\s]+([^\s]+)") Then
      Exit Function
    End If

    Return True
  End Function

  ''' <summary>
  ''' Proveraval parolata za otgovarqsta nivo na bezopasnost.
  ''' </summary>
  ''' <param name="password">Izpolzvana parola</param>
  ''' <param name="pbPWRobustnessLow">Nizko nivo na bezopasnost.</param>
  ''' <param name="pbPWRobustnessMiddle">Sredno nivo na bezopasnost.</param>
  ''' <param name="pbPWRobustnessHigh">Visoko nivo na bezopasnost.</param>
  ''' <remarks></remarks>
  Public Sub ValidatePasswordStrength(ByVal password As String, ByRef pbPWRobustnessLow As PictureBox, ByRef pbPWRobustnessMiddle As PictureBox, ByRef pbPWRobustnessHigh As PictureBox)
    ' Scores the password by how many character classes it contains (uppercase, lowercase, digit,
    ' anything else) and shows one, two or three indicator boxes. Score 1 shows one red box. Score
    ' 2, or 3 and 4 with fewer than 6 characters, shows two yellow boxes. Score 3 or 4 with at
    ' least 6 characters shows three green boxes. An empty password scores 0 and hides all three.
    ' Example: "abc1" and "Ab1!" are yellow, "Abc12!" is green.
    Dim score As Integer
    Dim hasDigit As Boolean
    Dim hasLower As Boolean
    Dim hasSymbol As Boolean
    Dim hasUpper As Boolean
    For Each c As Char In password
      If Char.IsUpper(c) Then
        hasUpper = True
      ElseIf Char.IsLower(c) Then
        hasLower = True
      ElseIf Char.IsDigit(c) Then
        hasDigit = True
      Else
        hasSymbol = True
      End If
    Next

    If hasUpper Then score += 1
    If hasLower Then score += 1
    If hasDigit Then score += 1
    If hasSymbol Then score += 1

    If score = 1 Then
      pbPWRobustnessLow.BackColor = Color.Red
      pbPWRobustnessLow.Visible = True
      pbPWRobustnessMiddle.Visible = False
      pbPWRobustnessHigh.Visible = False
      pbPWRobustnessMiddle.Visible = False
      pbPWRobustnessHigh.Visible = False
    ElseIf score = 2 OrElse score > 2 AndAlso password.Length < 6 Then
      pbPWRobustnessLow.BackColor = Color.Yellow
      pbPWRobustnessLow.Visible = True
      pbPWRobustnessMiddle.BackColor = Color.Yellow
      pbPWRobustnessMiddle.Visible = True
      pbPWRobustnessHigh.Visible = False
      pbPWRobustnessMiddle.BackColor = Color.Yellow
      pbPWRobustnessMiddle.Visible = True
      pbPWRobustnessHigh.Visible = False
    ElseIf score > 2 AndAlso password.Length > 5 Then
      pbPWRobustnessLow.BackColor = Color.Green
      pbPWRobustnessLow.Visible = True
      pbPWRobustnessMiddle.BackColor = Color.Green
      pbPWRobustnessMiddle.Visible = True
      pbPWRobustnessHigh.BackColor = Color.Green
      pbPWRobustnessHigh.Visible = True
    Else
      pbPWRobustnessLow.Visible = False
      pbPWRobustnessMiddle.Visible = False
      pbPWRobustnessHigh.Visible = False
    End If

  End Sub

  ''' <summary>
  ''' Изчислява матаматически израз и връща резултата
  ''' </summary>
  ''' <param name="expr">Пресмятания математически израз с над 2 аргумента.</param>
  ''' <returns>Резултата от изчисления математически израз с над 2 аргумента.</returns>
  ''' <remarks></remarks>
  Public Function CalcString(ByVal expr As String) As Double
    ' Evaluates an arithmetic expression first through DataTable.Compute. Only when Compute throws
    ' does the hand-written parser below run: it resolves the innermost parentheses first, then
    ' the rest through givePrecedence, and returns 0 for unbalanced parentheses.
    Try
      Dim tb As New DataTable
      ' tb has no columns, so the expression cannot refer to column names; a result CDbl cannot
      ' convert also lands in the Catch.
      Return CDbl(tb.Compute(expr, Nothing))

    Catch ex As Exception
    End Try


    Dim res As Double
    Dim bracket2 As Double
    Dim bracket1 As Double
    Dim temp As String

    expr = Trim(expr)
    If InStr(expr, "(") Then
      bracket2 = 1
      ' Each pass scans forward and records the last "(" before the first ")", which is an
      ' innermost pair; after its contents are replaced, both positions are reset so the scan
      ' restarts from the left.
      While InStr(expr, "(")
        ' Reaching the end while a "(" remains means it has no closing partner, and the function
        ' leaves through out.
        If bracket2 > Len(expr) Then GoTo out
        temp = Mid(expr, bracket2, 1)
        If temp = "(" Then
          bracket1 = bracket2
        ElseIf temp = ")" Then
          ' A ")" with no "(" before it also leaves through out.
          If bracket1 = 0 Then GoTo out
          bracket2 = bracket2
          res = Val(givePrecedence(Mid(expr, bracket1 + 1, bracket2 - bracket1 - 1)))

          ' Str writes a leading space for non-negative numbers, and the number readers accept
          ' spaces, so "(2+3)*4" becomes " 5*4" and evaluation continues.
          expr = Left(expr, bracket1 - 1) & Str(res) & Right(expr, Len(expr) - bracket2)
          bracket1 = 0
          bracket2 = 0
          res = 0
        End If
        ' After a splice bracket2 is 0 here, so this increment restarts the scan at position 1.
        bracket2 = bracket2 + 1
      End While
    End If
    If expr <> "" Then
      Return Val(givePrecedence(expr))
    Else


      Return res
    End If
out:
    ' Returning Nothing from a Double function gives 0.
    Return Nothing

  End Function

  ''' <summary>
  ''' Resolves one operator per pass in a fixed order: "!" first, then "^", "/", "*", "+" and "-",
  ''' splicing each result back into the text until no operator is left. For example "2*3+4" becomes
  ''' " 6+4" and then " 10". When solveFor returns "", as for a lone signed number such as "-5", the
  ''' loop stops and the text is returned as it stands.
  ''' </summary>
  Private Function givePrecedence(ByVal expr As String) As String

    Dim temp As String
    Dim loc As Integer

    temp = ""

    Do Until InStr(expr, "!") = 0 And InStr(expr, "*") = 0 And InStr(expr, "/") = 0 And InStr(expr, "^") = 0 And InStr(expr, "+") = 0 And InStr(expr, "-") = 0

      ' Lets the interface process messages on every pass of the loop.
      DoEvents()

      loc = InStr(expr, "!")

      If loc Then

        temp = solveFor("!", expr)

      Else

        loc = InStr(expr, "^")

        If loc Then

          temp = solveFor("^", expr)

        Else
          loc = InStr(expr, "/")
          If loc Then
            temp = solveFor("/", expr)
          Else
            loc = InStr(expr, "*")
            If loc Then
              temp = solveFor("*", expr)
            Else
              '------------------------------
              'Therefore solving should be done
              '------------------------------

              loc = InStr(expr, "+")

              If loc Then

                temp = solveFor("+", expr)

              Else

                loc = InStr(expr, "-")

                If loc Then

                  temp = solveFor("-", expr)

                End If

              End If

            End If
          End If


        End If

      End If

      If temp = "" Then
        Exit Do
      End If

      expr = temp
    Loop

    Return expr

  End Function

  ''' <summary>
  ''' Works on the first occurrence of sign. For "+" and "-" it always takes the first number and
  ''' the one after it from the start of the text, so additions and subtractions run left to right
  ''' whichever of the two was found. For the other operators it reads the left operand backwards
  ''' from the operator and the right operand forwards, then puts the result in place of both.
  ''' </summary>
  Private Function solveFor(ByVal sign As String, ByVal expr As String) As String

    Dim temp, strtemp As String

    Dim pos2, i, opr1Start As Integer

    temp = ""

    Dim pos As Integer

    opr1Start = 1

    pos = InStr(expr, sign)

    If sign <> "!" AndAlso (sign = "+" Or sign = "-") Then

      strtemp = GetNumFrom(1, expr)

      ' If the first number spans the whole text there is nothing to add or subtract, and "" tells
      ' givePrecedence to stop.
      If Len(strtemp) = Len(expr) Then

        Return ""

      End If

      ' The second number is read together with its sign, and that sign picks the operation. For
      ' "3-2" it reads "-2", so the sign becomes "-", the operand after it is "2", and the result
      ' " 1" replaces all three characters.
      temp = GetNumFrom(Len(strtemp) + 1, expr)
      If Math.Sign(Val(temp)) < 0 Then

        sign = "-"

      Else

        sign = "+"

      End If

      ' Searches for the chosen sign starting at the last character of the first number, so a sign
      ' at the very start of the text is skipped.
      pos = InStr(Len(strtemp), expr, sign)

      pos2 = Len(strtemp) + Len(temp)

      temp = Eval(GetNumFrom(pos + 1, expr), sign, strtemp)

      expr = Left(expr, opr1Start - 1) & temp & Right(expr, Len(expr) - pos2)

      Return expr

    End If

    ' Walks left from the operator collecting digits, spaces, periods, "e" and a sign that follows
    ' an "e"; any other character marks where the left operand starts. Setting i to 1 ends the
    ' loop.
    For i = pos - 1 To 1 Step -1

      strtemp = Mid(expr, i, 1)

      If Asc(strtemp) >= 48 And Asc(strtemp) <= 58 Or strtemp = " " Or strtemp = "." Or LCase(strtemp) = "e" Then

        temp = strtemp & temp

      ElseIf (strtemp = "-" Or strtemp = "+") And i - 1 > 0 Then

        If Mid(expr, i - 1, 1) = "e" Then

          temp = strtemp & temp

        Else

          opr1Start = i + 1

          i = 1

        End If

      Else

        opr1Start = i + 1

        i = 1

      End If

    Next


    If Trim(temp) <> "" Then

      If sign = "!" Then

        ' Factorial accepts whole numbers only; "2.5!" returns "", which stops the evaluation.
        If Int(Val(temp)) <> Val(temp) Then

          Return ""

        Else

          expr = Left(expr, opr1Start - 1) & Str(fact(Val(temp))) & Right(expr, Len(expr) - pos)

          Return expr

        End If

      Else

        ' pos2 marks the end of the right operand, so everything from opr1Start through it is
        ' replaced by the result; in "2*3+4" the "2*3" becomes " 6", giving " 6+4".
        pos2 = pos + Len(GetNumFrom(pos + 1, expr))

        temp = Eval(GetNumFrom(pos + 1, expr), sign, temp)

        expr = Left(expr, opr1Start - 1) & temp & Right(expr, Len(expr) - pos2)

        Return expr

      End If

    Else

      Return ""


    End If


  End Function

  ''' <summary>
  ''' Reads a number starting at Pos: digits, spaces, periods, and a sign only before any digit. An
  ''' "e" appends "E" plus the exponent read by a recursive call, so reading "1.5e-3*2" from
  ''' position 1 gives "1.5E-3". Setting i to Len(expr) ends the loop, and a Pos past the end
  ''' returns "".
  ''' </summary>
  Private Function GetNumFrom(ByVal Pos As Integer, ByVal expr As String) As String

    Dim i As Integer

    Dim temp As String

    Dim result As String = ""

    If Pos <= Len(expr) Then

      For i = Pos To Len(expr)

        temp = Mid(expr, i, 1)

        If Asc(temp) >= 48 And Asc(temp) <= 58 Or temp = " " Or temp = "." Or ((temp = "-" Or temp = "+") And Trim(result) = "") Then

          result = result & temp

        Else

          If LCase(temp) = "e" Then

            result = result & "E" & GetNumFrom(i + 1, expr)

            i = Len(expr)

          End If

          i = Len(expr)

        End If

      Next i

      Return result

    Else

      Return ""

    End If

  End Function


  ''' <summary>
  ''' Applies the operator to the two operands through Val and returns the result through Str, whose
  ''' leading space for non-negative values the number readers skip; an unknown operator returns
  ''' String.Empty.
  ''' </summary>
  Private Function Eval(ByVal temp As String, ByVal sign As String, ByVal prevExpr As String) As String

    Eval = String.Empty

    Select Case sign

      Case "+"


        Eval = Str(Val(prevExpr) + Val(temp))

      Case "-"


        Eval = Str(Val(prevExpr) - Val(temp))

      Case "*"

        Eval = Str(Val(prevExpr) * Val(temp))

      Case "/"

        Eval = Str(Val(prevExpr) / Val(temp))

      Case "^"


        Eval = Str(Val(prevExpr) ^ Val(temp))

      Case Else

        Eval = String.Empty

    End Select


  End Function

  ''' <summary>
  ''' A num of 0 or below returns 1; the Double from Val is converted to Integer on the way in.
  ''' </summary>
  Private Function fact(ByVal num As Integer) As Double

    Dim i As Integer

    fact = 1

    For i = 1 To num

      fact = fact * i

    Next

  End Function

  ''' <summary>
  ''' Overwrites SQLLog.txt in appPath with each item passed through Crypto.DecryptText, each
  ''' followed by a line of 60 dashes. The loop casts every element to String, so an element of
  ''' another type throws.
  ''' </summary>
  Public Sub DecryptToFile(ByVal stringsToDecrypt() As Object, ByVal appPath As String)
    Dim logDB As New IO.StreamWriter(IO.Path.Combine(appPath, "SQLLog.txt"), False)
    For Each item As String In stringsToDecrypt
      logDB.WriteLine(Crypto.DecryptText(item))
      logDB.WriteLine(StrDup(60, "-"c))
    Next
    logDB.Close()
  End Sub

  ''' <summary>
  ''' Collects the texts of a menu tree, skipping separators and everything under them, and appends
  ''' them to Menus.txt in the current working directory. Pass either mainMen or itm; with both
  ''' Nothing the loop has no collection and throws. Each call, nested ones included, writes and
  ''' clears the shared Static list, so a nested call writes what its parent gathered so far with
  ''' its own items, which keeps the file in menu order.
  ''' </summary>
  Public Sub WriteMenuItems(Optional ByVal mainMen As MainMenu = Nothing, Optional ByVal itm As MenuItem = Nothing)
    Static menuTexts As New ArrayList
    Dim items As Menu.MenuItemCollection = Nothing

    If Not IsNothing(mainMen) Then
      items = mainMen.MenuItems
    ElseIf Not IsNothing(itm) Then
      items = itm.MenuItems
    End If

    Dim log As StreamWriter

    For Each item As MenuItem In items
      If item.Text <> "-" Then
        menuTexts.Add(item.Text)
        If item.MenuItems.Count > 0 Then
          WriteMenuItems(Nothing, item)
        End If
      End If
    Next

    log = New StreamWriter("Menus.txt", True)
    For Each menuText As String In menuTexts
      log.WriteLine(menuText)
    Next
    log.Close()
    menuTexts.Clear()
  End Sub

  Public Sub PrintTable(ByVal dt As DataTable)
    Dim columnCount As Integer
    Dim totalWidth As Integer

    For Each column As DataColumn In dt.Columns
      columnCount += 1
      totalWidth += column.ColumnName.Length + 4
    Next

    For Each row As DataRow In dt.Rows
      For i As Integer = 0 To columnCount - 1
      Next
    Next

    DataDispose(dt)
  End Sub

  ''' <summary>
  ''' Appends the time, the method name, the SQL text and a blank line to a fixed log file at the
  ''' root of drive C.
  ''' </summary>
  Public Sub SetLog(ByVal sql As String, ByVal methodName As String)
    Dim log As New StreamWriter("C:\testLog.txt", True)
    log.WriteLine(Now.ToShortTimeString())
    log.WriteLine(methodName)
    log.WriteLine(sql)
    log.WriteLine()
    log.Close()
  End Sub

  ''' <summary>
  ''' Exports the report in the given format and copies the whole export into a new MemoryStream
  ''' positioned at its start, which the caller then owns; the Using block closes the export stream.
  ''' </summary>
  Public Function ExportCrystalReport(ByRef crDoc As ReportDocument, ByVal docFormat As ExportFormatType) As MemoryStream
    Dim buffer As Byte()

    Using reportStream As Stream = crDoc.ExportToStream(docFormat)
      buffer = New Byte(CInt(reportStream.Length) - 1) {}
      reportStream.Read(buffer, 0, CInt(reportStream.Length))
    End Using

    Return New MemoryStream(buffer)
  End Function

  ''' <summary>
  ''' Points the control's help at help_&lt;language&gt;.chm beside the executable, chosen by the
  ''' two-letter UI culture; several languages fall back to the "us" file and Ukrainian uses the
  ''' "ru" file.
  ''' </summary>
  Public Sub SetHelpKeyword(ByVal ctrl As Control, ByVal keyword As String)
    Dim helpProvider As New HelpProvider()
    Dim lang As String = CultureInfo.CurrentUICulture.Name.Substring(0, 2)

    If lang = "zu" Then lang = "us"
    If lang = "ar" Then lang = "us"
    If lang = "fi" Then lang = "us"
    If lang = "lv" Then lang = "us"
    If lang = "pl" Then lang = "us"
    If lang = "tk" Then lang = "us"
    If lang = "uk" Then lang = "ru"

    helpProvider.HelpNamespace = Path.Combine(Application.StartupPath, "help_" & lang & ".chm")
    helpProvider.SetHelpNavigator(ctrl, HelpNavigator.KeywordIndex)
    helpProvider.SetHelpKeyword(ctrl, keyword)
    helpProvider.Dispose()
  End Sub

  ''' <summary>
  ''' Unlike the two-argument overload, this one looks for the help file under
  ''' GetApplicationDataPath and applies no language mapping, so a "zu" culture looks for
  ''' help_zu.chm.
  ''' </summary>
  Public Sub SetHelpKeyword(ByVal ctrl As Control, ByVal keyword As String, ByVal hlpNavigator As HelpNavigator)
    Dim helpProvider As HelpProvider
    Dim lang As String = CultureInfo.CurrentUICulture.Name.Substring(0, 2)

    helpProvider = New HelpProvider()
    helpProvider.HelpNamespace = Path.Combine(GetApplicationDataPath(), "help_" & lang & ".chm")
    helpProvider.SetHelpNavigator(ctrl, hlpNavigator)
    helpProvider.SetHelpKeyword(ctrl, keyword)
    helpProvider.Dispose()
  End Sub

  ''' <summary>
  ''' Returns the MySQL auto_increment_increment setting, read from the second column of the SHOW
  ''' VARIABLES row. For other database types, an empty result, or any error, it returns 1.
  ''' </summary>
  Public Function GetAutoIncrementOffset(ByVal dbConnection As Data.Database) As Integer
    Dim offset As Integer = 1

    Try
      If dbConnection.DatabaseType = Data.Database.DatabaseTypes.MySQL Then
        Dim reader As IDataReader = dbConnection.ExecuteReader("SHOW variables LIKE 'auto_increment_increment'")
        If reader.Read() Then
          offset = CInt(reader.GetValue(1))
        End If
        reader.Close()
      End If
    Catch ex As Exception
    End Try

    Return offset
  End Function

  Public Function ConvertLongToString(ByVal lngParameter As Long) As String
    Return lngParameter.ToString()
  End Function

  ''' <summary>
  ''' Converts millimetres to whole pixels at the current horizontal DPI, truncating: 10 mm at 120
  ''' DPI is 47.24 and returns 47. The Size and SizeF overloads use this horizontal ratio for height
  ''' as well.
  ''' </summary>
  Public Function MillimetresToPixels(ByVal mm As Double) As Integer
    Return CInt(Math.Floor(mm * (DpiXRatio * DefaultDpiX) / 25.4))
  End Function

  Public Function MillimetresToPixels(ByVal size As SizeF) As SizeF
    Return New SizeF(MillimetresToPixels(CDbl(size.Width)), MillimetresToPixels(CDbl(size.Height)))
  End Function

  Public Function MillimetresToPixels(ByVal size As Size) As Size
    Return New Size(MillimetresToPixels(CDbl(size.Width)), MillimetresToPixels(CDbl(size.Height)))
  End Function

  ''' <summary>
  ''' Converts to points at 72 per inch, rounded to the nearest quarter point with halves going to
  ''' even: 10 mm is 28.35 points, times 4 is 113.39, rounded to 113, giving 28.25.
  ''' </summary>
  Public Function MillimetresToPoints(ByVal mm As Double) As Single
    Return CSng(Math.Round(4 * (mm * 72 / 25.4), MidpointRounding.ToEven) / 4)
  End Function

  Public Property BlockData() As String
    Get
      Return Crypto.DecryptText(d_prm)
    End Get
    Set(ByVal value As String)
      d_prm = Crypto.EncryptText(value)
    End Set
  End Property

  Public Property EmailQueue() As Queue
    Get
      ' Returns a new synchronized wrapper on every call. All wrappers lock the same underlying
      ' queue, so threads that go through this getter are serialized against each other. The
      ' setter replaces the underlying queue, and wrappers obtained earlier keep pointing at the
      ' old one.
      Return Queue.Synchronized(m_emailQueue)
    End Get
    Set(ByVal value As Queue)
      m_emailQueue = value
    End Set
  End Property

  Public Property EmailProperties() As EmailFields
    Get
      Return m_EmailProperties
    End Get
    Set(ByVal value As EmailFields)
      m_EmailProperties = value
    End Set
  End Property

  Public Property ControlOnFocus() As Stack(Of Object)
    Get
      ' The same stack that DataGridViewControlOnFocusPush pushes to; replacing it through the
      ' setter sends later pushes to the new stack.
      Return m_ControlOnFocus
    End Get
    Set(ByVal value As Stack(Of Object))
      m_ControlOnFocus = value
    End Set
  End Property

  ''' <summary>
  ''' Builds a Bulgarian culture once and caches it, overriding its separators: numbers use "." as
  ''' the decimal point, both short and long dates read dd.MM.yyyy, and times use 24-hour HH:mm:ss.
  ''' The same mutable instance is returned every time, so a change made by one caller is seen by
  ''' all.
  ''' </summary>
  Public ReadOnly Property ApplicationCulture() As CultureInfo
    Get
      If m_ApplicationCulture Is Nothing Then
        m_ApplicationCulture = New CultureInfo("bg-BG")
        With m_ApplicationCulture
          .NumberFormat.NumberDecimalSeparator = "."
          .NumberFormat.CurrencyDecimalSeparator = "."
          .NumberFormat.NegativeSign = "-"
          .DateTimeFormat.DateSeparator = "."
          .DateTimeFormat.ShortDatePattern = "dd.MM.yyyy"
          .DateTimeFormat.LongDatePattern = "dd.MM.yyyy"
          .DateTimeFormat.TimeSeparator = ":"
          .DateTimeFormat.ShortTimePattern = "HH:mm:ss"
          .DateTimeFormat.LongTimePattern = "HH:mm:ss"
        End With
      End If

      Return m_ApplicationCulture
    End Get
  End Property

  ''' <summary>
  ''' Built on first read from the resource text, with " (Administrator)" appended when the process
  ''' runs in the Administrator role. The result is cached, so later changes of language or role do
  ''' not show.
  ''' </summary>
  Public ReadOnly Property MDIShellText() As String
    Get
      If m_MDIShellText Is Nothing Then
        m_MDIShellText = Dictionary.GetResource("mdiShell.Text")
        If IsInRole(WindowsBuiltInRole.Administrator) Then
          m_MDIShellText &= " (Administrator)"
        End If
      End If

      Return m_MDIShellText
    End Get
  End Property

  Public Property UserNumber() As String
    Get
      Return m_userNumber
    End Get
    Set(ByVal value As String)
      m_userNumber = value
    End Set
  End Property

  ''' <summary>
  ''' Splits the comma-separated list and compares each trimmed entry with the trimmed UserNumber,
  ''' so "3, 7,12" matches user number "7". UserNumber must be set first, since Trim is called on
  ''' it.
  ''' </summary>
  Public Function ChechForUserNumberCompability(ByVal numberList As String) As Boolean
    For Each number As String In numberList.Split(","c)
      If number.Trim() = m_userNumber.Trim() Then
        Return True
      End If
    Next

    Return False
  End Function

  ''' <summary>
  ''' Maps an operation type to a localized display name, and several types share one name, such as
  ''' Sale, TradeObject and TouchScreen. A type without a case returns String.Empty without a
  ''' dictionary lookup. The last few types use menu caption keys instead of str keys.
  ''' </summary>
  Public Function GetOperationName(ByVal opType As TOperType) As String
    Dim resourceName As String = String.Empty

    Select Case opType
      Case TOperType.Delivery
        resourceName = "strDeliveryOp"
      Case TOperType.Sale, TOperType.TradeObject, TOperType.TouchScreen
        resourceName = "strSaleOp"
      Case TOperType.Waste
        resourceName = "strWaste"
      Case TOperType.Revision
        resourceName = "strRevision"
      Case TOperType.ProduceIn, TOperType.ProduceOut
        resourceName = "strProduction"
      Case TOperType.TransferIn, TOperType.TransferOut
        resourceName = "strTransfer"
      Case TOperType.WriteOut
        resourceName = "strWriteOut"
      Case TOperType.Request
        resourceName = "strRequest"
      Case TOperType.Offer
        resourceName = "strOffer"
      Case TOperType.Proform
        resourceName = "strProform"
      Case TOperType.ConsigGive
        resourceName = "strConsigmentGive"
      Case TOperType.ConsigAccounting
        resourceName = "strConsigmentAccouting"
      Case TOperType.ConsigReturn
        resourceName = "strReturnConsignment"
      Case TOperType.ConsigTake
        resourceName = "strDeliveryOnConsignment"
      Case TOperType.Order, TOperType.RestaurantOrder
        resourceName = "strOrderOp"
      Case TOperType.RecipeIn, TOperType.ComplexRecipeIn
        resourceName = "strRecipeIn"
      Case TOperType.RecipeOut, TOperType.ComplexRecipeOut
        resourceName = "strProduct"
      Case TOperType.ComplexProduceIn, TOperType.ComplexProduceOut
        resourceName = "strComplexProduction"
      Case TOperType.DebitNote
        resourceName = "strDebitNote"
      Case TOperType.CreditNote
        resourceName = "strCreditNote"
      Case TOperType.Guarantee
        resourceName = "strWarrantyCard"
      Case TOperType.Refund
        resourceName = "strRefund"
      Case TOperType.AdvancePayment
        resourceName = "strAdvancePayment"
      Case TOperType.DebitNoteBySupplier
        resourceName = "strReceivedDebitNote"
      Case TOperType.CreditNoteBySupplier
        resourceName = "strReceivedCreditNote"
      Case TOperType.InputControl
        resourceName = "mnuOperManagementInputControl.Text"
      Case TOperType.ConsigGiveBySupplier
        resourceName = "mnuOperReceiveConsignationGive.Text"
      Case TOperType.ConsigAccountingBySupplier
        resourceName = "mnuOperReceiveConsignationAccounting.Text"
      Case TOperType.ConsigReturnBySupplier
        resourceName = "mnuOperReceiveConsignationReturn.Text"
      Case Else
        Return String.Empty
    End Select

    If String.IsNullOrEmpty(resourceName) Then
      Return resourceName
    End If

    Return Dictionary.GetResource(resourceName)
  End Function

  ''' <summary>
  ''' True when the lowercased measure equals one of six count-type measure names taken from the
  ''' resource dictionary and also lowercased; any other spelling returns False.
  ''' </summary>
  Public Function HasWholeNumberMeasure(ByVal measure As String) As Boolean
    Select Case measure.ToLowerInvariant()
      Case Dictionary.GetResource("strMeasureNumber").ToLowerInvariant(), _
           Dictionary.GetResource("strMeasurePack").ToLowerInvariant(), _
           Dictionary.GetResource("strMeasureBox").ToLowerInvariant(), _
           Dictionary.GetResource("strMeasurePacking").ToLowerInvariant(), _
           Dictionary.GetResource("strMeasurePackage").ToLowerInvariant(), _
           Dictionary.GetResource("strMeasureCashbox").ToLowerInvariant()
        Return True
    End Select

    Return False
  End Function

  ''' <summary>
  ''' Builds an empty DataTable with one column per public field and then one per public property of
  ''' T, each with the member's name and type. The argument's value is never used; only its
  ''' compile-time type T matters. A field and a property with the same name throw a
  ''' DuplicateNameException, and DataColumn rejects Nullable property types.
  ''' </summary>
  Public Function CreateDataTableSchema(Of T)(ByVal type As T) As DataTable
    Dim fields As FieldInfo()
    Dim properties As PropertyInfo()
    Dim table As New DataTable()

    fields = GetType(T).GetFields()
    properties = GetType(T).GetProperties()

    For Each field As FieldInfo In fields
      table.Columns.Add(field.Name, field.FieldType)
    Next

    For Each prop As PropertyInfo In properties
      table.Columns.Add(prop.Name, prop.PropertyType)
    Next

    Return table
  End Function

  Public Enum LotMethod
    FIFO
    LIFO
    Choice
  End Enum

  Public Enum OperationSign
    Income = -1
    Outcome = 1
    Neutral = 0
  End Enum

  Public Enum OperationResult
    OK
    NetworkError
    Exception
    Cancel
  End Enum

  Public Enum PrintAction As Byte
    NoPrint
    Print
    Preview
    Cancel
  End Enum

  Public Enum GoodPriceGroup
    WholeSalePrice = 0
    RetailPrice
    PriceGroup1
    PriceGroup2
    PriceGroup3
    PriceGroup4
    PriceGroup5
    PriceGroup6
    PriceGroup7
    PriceGroup8
    NotSet
    LastPrice
  End Enum

  <Flags()> _
  Public Enum OperationAttributes
    HasPayment = 1
    CheckForZeroQtty = 2
    CheckForNegativeQtty = 4
    CheckForValidDiscount = 8
    DoNotShowGoods = 16
  End Enum

  ''' <summary>
  ''' Възможни различни стойности за причина на връщане.
  ''' </summary>
  Public Enum TRefundReason
    OperatorError
    ReturnOrReplace
    TaxBaseReduction
  End Enum

#Region " TYPES "

  ''' <summary>
  ''' Same order as TLanguage, so the two enums share numeric values: BG and Bulgarian are 0, and TK
  ''' and Turkmen are 18.
  ''' </summary>
  Public Enum TLanguageShort As Byte
    BG
    EN
    DE
    RU
    TR
    SQ
    SR
    RO
    EL
    ZU
    HY
    KA
    ES
    UK
    PL
    LV
    FI
    AR
    TK
  End Enum

  Public Enum TLanguage As Byte
    Bulgarian
    English
    German
    Russian
    Turkish
    Albanian
    Serbian
    Romanian
    Greek
    EnglishUS
    Armenian
    Georgian
    Spanish
    Ukrainian
    Polish
    Latvian
    Finnish
    Arabic
    Turkmen
  End Enum

  Public Enum PartnerType
    All
    Supplier
    Customer
  End Enum

  ''' <summary>
  ''' These numbers are the application's own; GetDeviceManagerCountryID translates them into a
  ''' different numbering.
  ''' </summary>
  Public Enum TCountry
    Bulgaria = 0
    Russia = 1
    Kenya = 2
    Romania = 3
    Malta = 4
    Greece = 5
    Cyprus = 6
    Kazakhstan = 7
    Moldova = 8
    Belarus = 9
    USA = 10
    Canada = 11
    Armenia = 12
    Georgia = 13
    Spain = 14
    Mexico = 15
    Austria = 16
    Ukraine = 17
    Tanzania = 18
    SouthAfrica = 19
    Rwanda = 20
    Germany = 21
    Turkey = 22
    Azerbaijan = 23
    Poland = 24
    Zambia = 25
    UnitedKingdom = 26
    UAE = 27
    Latvia = 28
    Oman = 29
    Cuba = 30
    Finland = 31
    Kyrgyzstan = 32
    SaudiArabia = 33
    Turkmenistan = 34
    Universal = 35
    Kuwait = 36
    Bahrain = 37
    Nigeria = 38
    Uzbekistan = 39
    Uganda = 40
    Malawi = 41
  End Enum

  Public Enum TPaymentType As Byte
    Cash = 1
    Bank = 2
    Card = 3
    Other = 4
    ElectronicPoints = 5
  End Enum

  ''' <summary>
  ''' Stored as a Byte. The Regulation 18 helpers below treat the type plus 1000, 2000 or 3000 as
  ''' further variants in database columns; those values do not fit this Byte enum and are handled
  ''' only as numbers in SQL text.
  ''' </summary>
  Public Enum TOperType As Byte
    NonValid = 0

    ' Операции за доставка
    Delivery = 1 ' Доставка
    Sale = 2 ' Продажба
    Waste = 3 ' Брак
    Revision = 4 ' Ревизия
    ProduceIn = 5 ' Производство IN
    ProduceOut = 6 ' Производство OUT
    TransferIn = 7 ' Трансфер IN
    TransferOut = 8 ' Трансфер OUT
    TradeObject = 9 ' Търговски обект (from TOUCH SCREEN)
    TouchScreen = 10 ' Продажба (TOUCH SCREEN)
    WriteOut = 11 ' Бракуване на оборотна стока

    ' Поръчки
    Request = 12 ' Заявка
    Offer = 13 ' Оферта

    ' Временни документи
    Proform = 14 ' Проформа

    ' Консигнации
    ConsigGive = 15 ' Консигнация - Дадена
    ConsigAccounting = 16 ' Отчитане на консигнации
    ConsigReturn = 17 ' Върната консигнация
    ConsigTake = 18 ' Консигнация – Взета  

    'Поръчка
    Order = 19

    'Rrencept Production
    RecipeIn = 20
    RecipeOut = 21
    ComplexRecipeIn = 22
    ComplexRecipeOut = 23
    ComplexProduceIn = 24
    ComplexProduceOut = 25

    'Финансови Документи
    DebitNote = 26
    CreditNote = 27

    'Гаранция
    Guarantee = 28

    PackingRecipeIn = 29
    PackingRecipeOut = 30
    PackingGive = 31
    PackingReturn = 32

    'Поръчка за Ресторантьорския бизнис
    ' Раздели се на две - PDA и Десктоп
    RestaurantOrder = 33 'PDA поръчка

    ' Възстановяване на ДДС
    Refund = 34

    'Резервация
    Reservation = 35

    'Авансово плащане с фактура - Доставка
    AdvancePayment = 36

    DebitNoteBySupplier = 37
    CreditNoteBySupplier = 38
    ' Връщане на сума от плащане
    RefundToSupplier = 39
    InputControl = 40

    'Регистрация на консигнации в регламент 18
    ConsigGiveBySupplier = 41
    ConsigAccountingBySupplier = 42
    ConsigReturnBySupplier = 43

    ImportProcessing = 80
    Invoice = 101
  End Enum

  Public Enum TRevaluation As Byte
    Addition 'Addition
    Substraction        'Subtraction
    Multiplication      'Multiplication
    Division           'Division
    PercentIncrease
    PercentDecrease
    RoundingUpTo
    RoundingDownTo
    MathematicalRoundingTo
    MarketingRounding
    EqualsTo
  End Enum

  Public Enum TGravity
    ForgetGravity
    NorthWestGravity
    NorthGravity
    NorthEastGravity
    WestGravity
    CenterGravity
    EastGravity
    SouthWestGravity
    SouthGravity
    SouthEastGravity
  End Enum

  Public Enum UserLevel
    User
    Chief
    Admin
    Owner
    Service
  End Enum

  ''' <summary>
  ''' Values are explicit and Excise is 2, so 1 is not used.
  ''' </summary>
  Public Enum GoodType
    Standard
    Excise = 2 'Акцизна
  End Enum

  Public Enum TExpenceType
    'Разходни операции
    ExpenceDelivery = -1
    ExpenceConsumable = -2
    ExpenceSalary = -3
    ExpenceRent = -4
    ExpenceOther = -5

    NotDefined = 6

    'Доходни операции
    ProfitOther = 7
    ProfitSale = 8

    ExpenseFuel = 9
    ProfitAdvance = 10
  End Enum

  Public Structure Payment
    Public ID As Integer
    Public Acct As Long
    Public OperType As TOperType
    Public PartnerID As Integer
    Public DebtSum As Double
    Public PaidSum As Double
    Public PaymentMode As PaymentMode
    Public PaymentSign As Integer
    Public PaymentDate As DateTime
    Public EndDate As String
    Public PaymentTypeID As Integer
    Public PaymentTypeName As String
    Public TransactionNumber As String
    Public UserID As Integer
    Public UserRealTime As String
  End Structure

  Public Structure TCashBook
    Public ID As Integer
    Public [Date] As String
    Public [Desc] As String
    Public OperType As TExpenceType
    Public Sign As Integer
    Public Profit As Double
    Public ObjectID As Integer
    Public UserID As Integer
    Public UserRealTime As String
  End Structure

  Public Structure TUser
    Public ID As Integer
    Public Code As String
    Public Name As String
    Public DisplayName As String
    Public Password As String
    Public UserLevel As UserLevel
    Public IsVeryUsed As Boolean
    Public GroupID As Integer
    Public CardNumber As String
    Public Disabled As Boolean
  End Structure


  Public Structure TGood
    Public ID As Integer
    Public Code As String
    Public BarCode1 As String
    Public BarCode2 As String
    Public BarCode3 As String
    Public Catalog1 As String
    Public Catalog2 As String
    Public Catalog3 As String
    Public Name As String
    Public DisplayName As String
    Public Measure1 As String
    Public Measure2 As String
    Public Ratio As Double
    Public PriceIn As Double
    Public PriceOut1 As Double
    Public PriceOut2 As Double
    Public PriceOut3 As Double
    Public PriceOut4 As Double
    Public PriceOut5 As Double
    Public PriceOut6 As Double
    Public PriceOut7 As Double
    Public PriceOut8 As Double
    Public PriceOut9 As Double
    Public PriceOut10 As Double
    Public PriceOut As Double
    Public Qtty As Double
    Public MinQtty As Double
    Public NominalQtty As Double
    Public WeightQtty As Double
    Public Description As String
    Public Type As GoodType
    Public IsRecipe As Boolean
    Public VATGroupID As Integer
    Public VATValue As Double
    Public IsVeryUsed As Boolean
    Public Search As String
    Public GroupID As Integer
    Public Discontinued As Boolean
    Public IsFoundByBarcode2 As Boolean
  End Structure

  Public Structure TObject
    Public ID As Integer
    Public Code As String
    Public Name As String
    Public DisplayName As String
    Public PriceGroup As GoodPriceGroup
    Public IsVeryUsed As Boolean
    Public GroupID As Integer
    Public Disabled As Boolean
  End Structure

  Public Structure TCurrency
    Public ID As Integer
    Public Currency As String
    Public Description As String
    Public ExchangeRate As Double
    Public Deleted As Boolean
  End Structure

  Public Structure TPartner
    Public ID As Integer
    Public Code As String
    Public Company As String
    Public MOL As String
    Public City As String
    Public Address As String
    Public Phone As String
    Public Fax As String
    Public email As String
    Public TaxNo As String
    Public Bulstat As String
    Public BankName As String
    Public BankCode As String
    Public BankAcct As String
    Public BankVATAcct As String
    Public PriceGroup As GoodPriceGroup
    Public Discount As Double
    Public Type As PartnerType
    Public IsVeryUsed As Boolean
    Public Search As String
    Public GroupID As Integer
    Public CardNumber As String
    Public Disabled As Boolean
    Public DisplayCompany As String
    Public DisplayMOL As String
    Public DisplayCity As String
    Public DisplayAddress As String
    Public DisplayPhone As String
    Public Note1 As String
    Public Note2 As String
    Public PaymentDays As Integer
    Public Birthday As String
    Public BIN As String
  End Structure

  '----------------------------
  ' BETA Payments related types
  '----------------------------
  Public Enum PaymentMode
    Debt = -1
    Paid = 1
  End Enum

  Public Enum TGroupPayment
    ByObject
    ByPartner
  End Enum

  Public Enum TOperationState
    Add
    Edit
    Transform
    Import
    Consignation
  End Enum

  ' On import, Invalid goods from invalid documents are rejected
  Public Structure TInvalidData
    Public RowIndex As Integer
    Public ColumnName As String
    Public Message As String
  End Structure

  Public Enum DiscountedPrice
    PriceIn
    PriceOut
    NoDiscount
  End Enum


  Public Structure TGroup
    Public ID As Integer
    Public Code As String
    Public Name As String
  End Structure

  Public Structure TGroupResult
    Public ID As Integer
    Public Code As String
    Public Caption As String
    Public FullPath As String
  End Structure

  Public Structure TVATGroup
    Public ID As Integer
    Public Code As String
    Public Name As String
    Public VATValue As Double
  End Structure

  Public Enum DatabaseType As Integer
    All = -1
    Access
    MSSQL
    MySQL
    Oracle
  End Enum

  Public Structure TObjectRegistration
    Public ID As Integer
    Public Code As String
    Public Company As String
    Public MOL As String
    Public City As String
    Public Address As String
    Public Phone As String
    Public Fax As String
    Public email As String
    Public TaxNo As String
    Public Bulstat As String
    Public BankName As String
    Public BankCode As String
    Public BankAcct As String
    Public BankVATAcct As String
    Public IsDefault As Boolean
    Public Note1 As String
    Public Note2 As String
  End Structure

#End Region

#Region " STRUCTS & TYPE DEFINITIONS "

  'Карта за запазване на Стоките и фактурите по сметки
  Public Structure Operation
    Public operType As TOperType
    Public acct As Integer
    Public goodID As Integer
    Public partnerID As Integer
    Public objectID As Integer
    Public operatorID As Long
    Public qtty As Double
    Public sign As Integer
    Public priceIn As Double
    Public priceOut As Double
    Public VATIn As Double
    Public VATOut As Double
    Public discount As Double
    Public currencyID As Integer
    Public [date] As String
    Public lot As String
    Public note As String
    Public srcDocID As Integer
    Public userID As Integer
    Public userRealTime As String
  End Structure

  Public Structure ReportElement
    Public ID As String
    Public SerializationReportType As String
    Public Name As String
    Public Description As String
    Public SQL As String
    Public colExpresion As DataColumn()
    Public ТaskPaneResultCommands() As ReportResultsCommands
    Public PostProcessor As IDataTablePostProcessor
  End Structure

  Public Structure SelectedAccountDetails
    Public Acct As Long
    Public OperType As TOperType
    Public PartnerID As Integer
  End Structure

  Public Structure ReportsResultStructure
    Public CommandID As ReportResultsCommands
    Public OperType As TOperType
    Public PartnerID As Integer
    Public ReportID As String
    Public DocumentNumber As Integer
    Public ResultTable As ImportOperationTable
    Public IsAdvancedPurchase As Boolean
  End Structure

#End Region

#Region " ENUMS "

  Public Enum TDocStyles As Byte
    Standart = 0
    Style1 = 1
    Style2 = 2
    Style3 = 3
    Style4 = 4
    Style5 = 5
    Style6 = 6
    Style7 = 7
    Style8 = 8

    Invisible = 100
  End Enum

  Public Enum TDocumentType As Byte
    Invoice = 0
    DebitNote = 1
    CreditNote = 2
    InvoiceWithVat = 100
    DebitNoticeWithVat = 101
    CreditNoticeWithVat = 102
    InvoiceWithoutVAT = 103
    DebitNoticeWithoutVAT = 104
    CreditNoticeWithoutVAT = 105
    ProformInvoice = 106
    SupplierDebitNote = 107
    SupplierCreditNote = 108
    ImportProcessing = 109
  End Enum

#End Region

#End Region

  Public Function GetDefaultPrinterName() As String
    ' A new PrinterSettings starts out pointing at the system default printer, so its PrinterName
    ' is that printer's name.
    Dim settings As New PrinterSettings()
    Return settings.PrinterName
  End Function

#Region "Regulation 18"

  ''' <summary>
  ''' Lists each type together with its 1000, 2000 and 3000 variants for an SQL IN list, so Sale (2)
  ''' gives "2, 1002, 2002, 3002". The trailing ", " is cut off at the end, which needs at least one
  ''' type; an empty array makes Substring throw.
  ''' </summary>
  Public Function GetOperTypesInRegulation18(ByVal operTypes() As CommonModule.TOperType) As String
    Dim types As String = String.Empty

    For Each ot As CommonModule.TOperType In operTypes
      types &= CStr(CByte(ot)) & ", " & CStr(CByte(ot) + 1000) & ", " & CStr(CByte(ot) + 2000) & ", " & CStr(CByte(ot) + 3000) & ", "
    Next

    Return types.Substring(0, types.Length - 2)
  End Function

  ''' <summary>
  ''' Builds an SQL expression that folds the offset variants back onto the base type, with IIF for
  ''' Access and CASE for other databases, so a stored 2002 reads as 2. The tests run from the
  ''' highest offset down, so 3002 is reduced by 3000 and not by 1000.
  ''' </summary>
  Public Function GetOperTypeColumnRegualtion18(ByVal databaseType As TDBAccessType, _
                                      ByVal operTypeColumnName As String) As String
    Dim sql As String = String.Empty

    If databaseType = TDBAccessType.Access Then
      sql = "IIF(" & operTypeColumnName & " > 3000, (" & operTypeColumnName & " - 3000), " & _
              "IIF(" & operTypeColumnName & " > 2000, (" & operTypeColumnName & " - 2000), " & _
              "IIF(" & operTypeColumnName & " > 1000, (" & operTypeColumnName & " - 1000), " & _
              operTypeColumnName & ")))"
    Else
      sql = "CASE WHEN " & operTypeColumnName & " > 3000 " & _
              "THEN " & "(" & operTypeColumnName & " - 3000) " & _
              "WHEN " & operTypeColumnName & " > 2000 " & _
              "THEN " & "(" & operTypeColumnName & " - 2000) " & _
              "WHEN " & operTypeColumnName & " > 1000 " & _
              "THEN " & "(" & operTypeColumnName & " - 1000) " & _
              "ELSE " & operTypeColumnName & " END"
    End If

    Return sql
  End Function
#End Region
  ''' <summary>
  ''' Проверява дали потребителя притежава дадената роля.
  ''' </summary>
  ''' <param name="role"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function IsInRole(ByVal role As WindowsBuiltInRole) As Boolean
    ' Checks the current Windows identity; under User Account Control, a non-elevated process
    ' started by an administrator reports False for the Administrator role.
    Dim principal As New WindowsPrincipal(WindowsIdentity.GetCurrent())
    Return principal.IsInRole(role)
  End Function

  ''' <summary>
  ''' Дава на коя да е група от хора права за писане в папката, където работи програмата.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub AddAccessRule(ByVal file As String)
    ' Grants the Everyone (World) group full control on a folder under the common application data
    ' folder. The rule is inherited by its direct files and subfolders only, because
    ' NoPropagateInherit stops it there. A missing folder is left alone, and any error is
    ' swallowed.
    Try
      file = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), file)

      If System.IO.Directory.Exists(file) Then
        Dim dirInfo As DirectoryInfo = New DirectoryInfo(file)
        Dim dirAcl As DirectorySecurity = dirInfo.GetAccessControl()
        dirAcl.AddAccessRule(New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing), _
                                          FileSystemRights.FullControl, _
                                          InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, _
                                          PropagationFlags.NoPropagateInherit, _
                                          AccessControlType.Allow))
        dirInfo.SetAccessControl(dirAcl)
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Starts regsvr32 silently with the "runas" verb, which asks for elevation, and does not wait
  ''' for the registration to finish. Declining the elevation prompt raises an exception that is
  ''' logged through WriteError.
  ''' </summary>
  Public Sub RegisterFile(ByVal filePath As String)
    Dim regsvr32 As New Process
    regsvr32.StartInfo.FileName = "regsvr32.exe"
    regsvr32.StartInfo.UseShellExecute = True
    regsvr32.StartInfo.Verb = "runas"
    Try
      regsvr32.StartInfo.Arguments = " /s " & Chr(34) & filePath & Chr(34)
      regsvr32.Start()
    Catch exp As Exception
      WriteError(exp, "CommonModule.RegisterFile")
    End Try
  End Sub

  ''' <summary>
  ''' activeUserID is passed as a query parameter, and the scalar result goes through CInt, so the
  ''' stored number lines up with UserLevel from 0 for User through 4 for Service.
  ''' </summary>
  Public Function GetActiveUserLevel(ByVal dbApplication As Data.Database, ByVal activeUserID As Integer) As Integer
    Return CInt(dbApplication.ExecuteScalar("SELECT UserLevel FROM users WHERE ID = ?", activeUserID))
  End Function

  Public Function GetActiveUserLevelAsUserLevel(ByVal dbApplication As Data.Database, ByVal activeUserID As Integer) As UserLevel
    Return CType(GetActiveUserLevel(dbApplication, activeUserID), UserLevel)
  End Function

  ''' <summary>
  ''' The object's stored price group number is cast to GoodPriceGroup, so 1 gives RetailPrice.
  ''' </summary>
  Public Function GetLockedObjectPriceGroup(ByVal dbApplication As Data.Database, ByVal objectID As Integer) As GoodPriceGroup
    Return CType(CInt(dbApplication.ExecuteScalar("SELECT PriceGroup FROM objects WHERE ID = ?", objectID)), GoodPriceGroup)
  End Function

End Module
