''' <summary>
''' Exception that carries its own error text, a flag saying whether the error should be shown, and
''' a connection status code. Each constructor fills these three values differently: the ErrId one
''' builds a numbered message and turns display on, the string ones put "ERROR: " before the given
''' text, and the Integer one maps a connection code to text through connectionMsg.
''' getConnectionStatus returns the stored code.
''' </summary>
Friend Class ClsSydatixException
    Inherits Exception

    Private Const errorMessage = "ERROR: "

    Private _Message As String
    Public connectionStatus As Integer
    Public Property Message() As String
        Get
            Return _Message
        End Get
        Set(ByVal Value As String)
            _Message = Value
        End Set
    End Property


    Private _DisplayError As Boolean
    Public Property DisplayError() As Boolean
        Get
            Return _DisplayError
        End Get
        Set(ByVal Value As Boolean)
            _DisplayError = Value
        End Set
    End Property

#Region "Constructor"

    Public Enum ErrId
        QueryCancelled
        NbCompaniesExceeded
        NoInternet
        LogOff
        SidFailed
        JobTooMany
        JobUnkownRequest
        DefaultValue
        AssignExcelHandle
    End Enum

    Public Sub New(ByVal errnum As ErrId)
        Dim sMessage As String

        ' Only this constructor turns display on; connectionStatus is not set here and stays at 0.
        Me.DisplayError = True

        ' The enum turns into its number when joined to the string, so NoInternet, the third
        ' member, gives "ERROR 2" before its text is added.
        sMessage = "ERROR " & errnum

        Select Case errnum
            Case ErrId.NbCompaniesExceeded
                sMessage &= ": Maximum Number Of companies excedeed"
            Case ErrId.QueryCancelled
                sMessage &= ": Query Cancelled!"
            Case ErrId.NoInternet
                sMessage &= ": Lantetix Add-in is not able to connect. Please ensure you have launched Lantetix Terminal and check your Internet connection."
            Case ErrId.LogOff
                sMessage &= ": You are not connected. Please login!"
            Case ErrId.SidFailed
                sMessage &= ": retrieving SID from server!"
            Case ErrId.JobTooMany
                sMessage &= ": XML Job can handle only a single request."
            Case ErrId.JobUnkownRequest
                sMessage &= ": XML Job : Unknown Request!"
            Case ErrId.DefaultValue
                sMessage &= ": Error during the process. See the log for details."
            ' Members with no case of their own, such as AssignExcelHandle, lose the number and
            ' get only the bare "ERROR: " prefix.
            Case Else
                sMessage = errorMessage
        End Select
        Me.Message = sMessage

    End Sub

    Public Sub New()
        Me.Message = errorMessage
        Me.DisplayError = False
        Me.connectionStatus = 0
    End Sub

    Public Sub New(ByVal auxMessage As String)
        Me.Message = String.Format("{0}{1}", errorMessage, auxMessage)
        Me.DisplayError = False
        Me.connectionStatus = 0
    End Sub

    ''' <summary>
    ''' The message is built the same way as in the string constructor: the prefix followed by the
    ''' given text.
    ''' </summary>
    Public Sub New(ByVal myapplicationError As Boolean, ByVal WarningMsg As String)
        Me.Message = errorMessage & WarningMsg
        Me.DisplayError = False
        Me.connectionStatus = 0
    End Sub

#End Region

    Public Sub New(ByVal myconnectionStatus As Integer)
        ' The status is kept as given, so -12 stores -12 with "ERROR : Lantetix terminal is not
        ' active", while -13 to -15 and any unlisted code give an empty message.
        Me.Message = connectionMsg(myconnectionStatus)
        Me.DisplayError = False
        Me.connectionStatus = myconnectionStatus
    End Sub

    Private Shared Function connectionMsg(ByVal myStatus As Integer) As String
        Select Case (myStatus)
            Case -2
                Return "ERROR: Logout"
            Case -1
                Return "ERROR: Newtwork Down"
            Case -6
                Return "ERROR : I.E. automation failed"
            Case -7
                Return "ERROR : curl Error"
            Case -12
                Return "ERROR : Lantetix terminal is not active"
            Case -13
                Return ""
            Case -14
                Return ""
            Case -15
                Return ""
            Case Else
                Return ""

        End Select
    End Function

    Public Function getConnectionStatus() As Integer
        Return Me.connectionStatus
    End Function

End Class
