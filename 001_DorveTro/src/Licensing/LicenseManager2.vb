' Holds process-wide licensing state in shared fields and exposes it through shared properties,
' while handing licence operations to LicenseHelper and to delegates that callers register. The
' shared constructor sets the defaults on first use, and Reset restores most of them later, so any
' value a caller sets lasts until Reset runs or the process ends. Licence bytes flow from
' readFromFile into LoadLicense, which replaces empty input before passing the bytes to a new
' LicenseHelper. Handlers for invalidation, loading, confirmation and reactivation are each kept
' as one multicast delegate, with a matching add and remove pair.
Namespace Licensing

Friend Class LicenseManager2

    ''' <summary>
    ''' Every field is Shared, so all callers in the process read and change one copy, and no
    ''' locking surrounds any read or write.
    ''' </summary>
    Private Shared _licensed As Boolean
    Private Shared _validateLicense As Boolean
    Private Shared _validateKey As Boolean
    Private Shared _stayUnlicensed As Boolean
    Private Shared _isUpgrade As Boolean
    Private Shared _usingEvaluation As Boolean
    Private Shared _licensedVersion As Integer
    Private Shared _trialVersion As Integer
    Private Shared _languageID As String
    Private Shared _productCode As String
    Private Shared _trialDays As Integer
    Private Shared _startVersion As Integer
    Private Shared _currentVersion As Integer
    Private Shared _startUpMode As TrialLimit
    Private Shared _trialStartDate As Date
    Private Shared _trialInfo As SortedList
    Private Shared _trialData As Byte()
    ''' <summary>
    ''' Each handler field starts as Nothing and becomes a multicast delegate as handlers are added;
    ''' Delegate.Remove gives Nothing again once the last handler is removed.
    ''' </summary>
    Private Shared _invalidateLicense As InvalidateLicenseEventHandler
    Private Shared _checkConfirmationCode As CheckConfirmationCodeEventHandler
    Private Shared _loadLicense As LoadLicenseEventHandler
    Private Shared _reactivateLicense As ReactivateLicenseEventHandler

    ''' <summary>
    ''' Restores the same defaults as the shared constructor, except that _languageID and
    ''' _trialStartDate keep their current values; registered handlers are not cleared, so they
    ''' survive a reset.
    ''' </summary>
    Friend Shared Sub Reset()

        _licensed = False
        _validateLicense = False
        _validateKey = False
        _stayUnlicensed = False
        _isUpgrade = False
        _usingEvaluation = False
        _licensedVersion = 0
        _trialVersion = 0
        _productCode = "DJUBRyq20J1S0H7w3lp5FSHkU0POhc645vBTRO3Qpm4ryDAN"
        _trialDays = 1
        _startVersion = 0
        _currentVersion = 1
        _startUpMode = TrialLimit.Trial_Days
        _trialInfo = New SortedList()
        _trialData = New Byte() {}

    End Sub

    Public Shared Sub AddInvalidateLicenseHandler(ByVal handler As InvalidateLicenseEventHandler)
        ' Delegate.Combine returns the handler alone when the existing field is Nothing, so the
        ' first registration needs no special case; adding the same handler twice makes it run
        ' twice.
        _invalidateLicense = CType([Delegate].Combine(_invalidateLicense, handler), InvalidateLicenseEventHandler)
    End Sub

    Public Shared Sub RemoveInvalidateLicenseHandler(ByVal handler As InvalidateLicenseEventHandler)
        ' Delegate.Remove takes out the last occurrence of the handler, and removing one that was
        ' never added leaves the list unchanged.
        _invalidateLicense = CType([Delegate].Remove(_invalidateLicense, handler), InvalidateLicenseEventHandler)
    End Sub

    ''' <summary>
    ''' Invalidates this machine's licence through the registered handlers and returns the
    ''' confirmation code they give, or "" when none is registered.
    ''' </summary>
    Public Shared Function TransferLicense() As String
        If _invalidateLicense Is Nothing Then
            Return ""
        End If
        ' When several handlers are registered, all of them run in order, and the string returned
        ' is the one from the last handler.
        Return _invalidateLicense.Invoke()
    End Function

    Public Shared Function GetHardwareID() As String
        Return LicenseHelper.mnXVjhLkuzfP()
    End Function

    Public Shared Sub AddCheckConfirmationCodeHandler(ByVal handler As CheckConfirmationCodeEventHandler)
        _checkConfirmationCode = CType([Delegate].Combine(_checkConfirmationCode, handler), CheckConfirmationCodeEventHandler)
    End Sub

    Public Shared Sub RemoveCheckConfirmationCodeHandler(ByVal handler As CheckConfirmationCodeEventHandler)
        _checkConfirmationCode = CType([Delegate].Remove(_checkConfirmationCode, handler), CheckConfirmationCodeEventHandler)
    End Sub

    ''' <summary>
    ''' The result comes from LicenseHelper, not from handlers added with
    ''' AddCheckConfirmationCodeHandler, and no shared state here is read or changed.
    ''' </summary>
    Public Shared Function ValidateConfirmationCode(ByVal hardwareID As String, ByVal confirmationCode As String) As Boolean
        Return LicenseHelper.ZrRNvHlikiwq(hardwareID, confirmationCode)
    End Function

    Friend Sub OnLoadLicense(ByVal license() As Byte)
        ' Passes the bytes to every registered load handler in order, and does nothing when none
        ' is registered.
        If _loadLicense IsNot Nothing Then
            _loadLicense.Invoke(license)
        End If
    End Sub

    Public Shared Sub AddLoadLicenseHandler(ByVal handler As LoadLicenseEventHandler)
        _loadLicense = CType([Delegate].Combine(_loadLicense, handler), LoadLicenseEventHandler)
    End Sub

    Public Shared Sub RemoveLoadLicenseHandler(ByVal handler As LoadLicenseEventHandler)
        _loadLicense = CType([Delegate].Remove(_loadLicense, handler), LoadLicenseEventHandler)
    End Sub

    Public Shared Sub LoadLicense(ByVal license() As Byte)

        ' data refers to the caller's own array, not a copy, so the helper works on the same bytes
        ' the caller passed.
        Dim data() As Byte = license

        ' Nothing or a zero-length array becomes New Byte(0) {}, which in VB declares an upper
        ' bound of 0: one byte with value 0. The helper therefore never gets Nothing or an empty
        ' array.
        If license Is Nothing OrElse license.Length = 0 Then
            data = New Byte(0) {}
        End If

        ' A fresh LicenseHelper is created for each call, and nothing here keeps a reference to it
        ' afterwards.
        Call New LicenseHelper().av7xEN2qhZ(data)

    End Sub

    Public Shared Sub AddReactivateLicenseHandler(ByVal handler As ReactivateLicenseEventHandler)
        _reactivateLicense = CType([Delegate].Combine(_reactivateLicense, handler), ReactivateLicenseEventHandler)
    End Sub

    Public Shared Sub RemoveReactivateLicenseHandler(ByVal handler As ReactivateLicenseEventHandler)
        _reactivateLicense = CType([Delegate].Remove(_reactivateLicense, handler), ReactivateLicenseEventHandler)
    End Sub

    Public Shared Function ValidateCode(ByVal code As String) As Boolean
        Return LicenseHelper.goi348hf283zrnAR(code)
    End Function

    Public Shared Sub readFromFile(ByVal fileName As String)

        ' FileMode.Open throws if the file does not exist, and FileAccess.Read opens it without
        ' write access.
        Dim fStream As System.IO.FileStream = New System.IO.FileStream( _
           fileName, _
            System.IO.FileMode.Open, _
            System.IO.FileAccess.Read _
        )

        Dim licenseData() As Byte

        ' VB array bounds are upper bounds, hence Length - 1. A 10-byte file gives New Byte(9),
        ' which has ten elements. An empty file gives New Byte(-1), an empty array that
        ' LoadLicense then turns into one zero byte. CInt throws OverflowException when Length - 1
        ' exceeds Integer.MaxValue.
        licenseData = New Byte(CInt(fStream.Length - 1)) {}

        fStream.Read( _
           licenseData, _
           0, _
           licenseData.Length _
        )

        ' The file is closed before LoadLicense runs, so it is not held open while the licence is
        ' loaded.
        fStream.Close()

        LoadLicense(licenseData)

    End Sub

    Public Shared Function GetLicenseText( _
       ByVal usingEvaluation As Boolean, _
       ByVal licensedVersion As Boolean, _
       ByVal stayUnlicensed As Boolean, _
       ByVal upgradeVersion As Boolean) As String

        ' The helper receives the arguments in a different order from this method's parameters:
        ' licensedVersion, upgradeVersion, usingEvaluation, stayUnlicensed. Keep that mapping when
        ' changing either signature.
        Return App.Hardware.AdapterHelpers.rJG1xOIUoA( _
           licensedVersion, _
           upgradeVersion, _
           usingEvaluation, _
           stayUnlicensed _
        )

    End Function

    ''' <summary>
    ''' The private constructor stops code outside the class from creating instances, since all
    ''' usable members are Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ' Shared constructor

    Shared Sub New()

        ' Runs once, before the first access to any shared member.
        _licensed = False
        _validateLicense = False
        _validateKey = False
        _stayUnlicensed = False
        _isUpgrade = False
        _usingEvaluation = False
        _licensedVersion = 0
        _trialVersion = 0
        _languageID = "DJUBRyq20J1S0H7w3lp5FSHkU0POhc645vBTRO3Qpm4ryDAN"
        _productCode = "DJUBRyq20J1S0H7w3lp5FSHkU0POhc645vBTRO3Qpm4ryDAN"
        _trialDays = 1
        _startVersion = 0
        _currentVersion = 1
        _startUpMode = TrialLimit.Trial_Days
        ' Now is the local time at which the class is first used, so the trial start reflects that
        ' moment unless a caller assigns trialStartDate.
        _trialStartDate = Now
        _trialInfo = New SortedList()
        _trialData = New Byte() {}

    End Sub


    ' Boolean properties

    Public Shared Property Licensed() As Boolean
        Get
            Return _licensed
        End Get

        Set(ByVal Value As Boolean)
            _licensed = Value
        End Set
    End Property

    ' String properties

    Public Shared Property productCode() As String
        Get
            Return _productCode
        End Get

        Set(ByVal Value As String)
            _productCode = Value
        End Set
    End Property

    Public Shared Property languageID() As String
        Get
            Return _languageID
        End Get

        Set(ByVal Value As String)
            _languageID = Value
        End Set
    End Property

    Public Shared Property ValidateKey() As Boolean
        Get
            Return _validateKey
        End Get
        Set(ByVal Value As Boolean)
            _validateKey = Value
        End Set
    End Property

    Public Shared Property StayUnlicensed() As Boolean
        Get
            Return _stayUnlicensed
        End Get
        Set(ByVal Value As Boolean)
            _stayUnlicensed = Value
        End Set
    End Property

    Public Shared Property isUpgrade() As Boolean
        Get
            Return _isUpgrade
        End Get
        Set(ByVal Value As Boolean)
            _isUpgrade = Value
        End Set
    End Property

    Public Shared Property ValidateLicense() As Boolean
        Get
            Return _validateLicense
        End Get
        Set(ByVal Value As Boolean)
            _validateLicense = Value
        End Set
    End Property

    Public Shared Property UsingEvaluation() As Boolean
        Get
            Return _usingEvaluation
        End Get
        Set(ByVal Value As Boolean)
            _usingEvaluation = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 1 in both the shared constructor and Reset, and any Integer is accepted on
    ''' assignment.
    ''' </summary>
    Public Shared Property trialDays() As Integer
        Get
            Return _trialDays
        End Get
        Set(ByVal Value As Integer)
            _trialDays = Value
        End Set
    End Property

    Public Shared Property licensedVersion() As Integer
        Get
            Return _licensedVersion
        End Get
        Set(ByVal Value As Integer)
            _licensedVersion = Value
        End Set
    End Property

    Public Shared Property trialVersion() As Integer
        Get
            Return _trialVersion
        End Get
        Set(ByVal Value As Integer)
            _trialVersion = Value
        End Set
    End Property

    Public Shared Property startVersion() As Integer
        Get
            Return _startVersion
        End Get
        Set(ByVal Value As Integer)
            _startVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 1, while startVersion defaults to 0.
    ''' </summary>
    Public Shared Property currentVersion() As Integer
        Get
            Return _currentVersion
        End Get
        Set(ByVal Value As Integer)
            _currentVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to TrialLimit.Trial_Days in both the shared constructor and Reset.
    ''' </summary>
    Public Shared Property startUpMode() As TrialLimit
        Get
            Return _startUpMode
        End Get
        Set(ByVal Value As TrialLimit)
            _startUpMode = Value
        End Set
    End Property

    Public Shared Property trialData() As Byte()
        Get
            ' Returns the stored array itself, so changing its elements changes the trial data
            ' every caller sees; the setter accepts Nothing without a check.
            Return _trialData
        End Get
        Set(ByVal Value As Byte())
            _trialData = Value
        End Set
    End Property

    Public Shared Property trialStartDate() As Date
        Get
            Return _trialStartDate
        End Get
        Set(ByVal Value As Date)
            _trialStartDate = Value
        End Set
    End Property

    Public Shared Property trialInfo() As SortedList
        Get
            ' Returns the shared SortedList itself, so entries added or removed through it affect
            ' all callers until the list is replaced or Reset runs.
            Return _trialInfo
        End Get
        Set(ByVal Value As SortedList)
            _trialInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' These delegate types are nested, so outside code refers to them through LicenseManager2 when
    ''' it builds handlers to pass to the add and remove methods.
    ''' </summary>
    Public Delegate Function CheckConfirmationCodeEventHandler( _
           ByVal harwareID As String, _
           ByVal confirmationCode As String _
    ) As Boolean

    Public Delegate Function InvalidateLicenseEventHandler() As String
    Public Delegate Sub LoadLicenseEventHandler(ByVal license() As Byte)
    Public Delegate Function ReactivateLicenseEventHandler(ByVal code As String) As Boolean

End Class

End Namespace
