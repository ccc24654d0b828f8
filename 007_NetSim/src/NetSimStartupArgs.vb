' Parses the program's command line into a startup mode plus an optional lab ID or file to load.
' It can be run again when a later launch passes its arguments to the running instance. Only the
' first argument is examined: a /lic switch, a bare GUID, a netsim:\\ link holding a GUID, or an
' existing file path. With no arguments, the application's activation data is tried instead. After
' the first evaluation the mode is fixed, and a later argument asking for the other mode is logged
' and ignored.
Option Explicit On
Option Strict On

Imports System.Windows

Public Class NetSimStartupArgs

#Region "Private members"
    ''' <summary>
    ''' The program's logger (Application.Logger), reached by name so that this class needs no
    ''' WPF type.
    ''' </summary>
    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("NetSim.UI.Logger")
    Private mStartupMode As StartupModeEnum
    Private mLabToLoadID As Guid
    Private mFileToLoad As String

    ''' <summary>
    ''' Flag for ensuring that the StartupMode is single user if NetSim was not initially launched in LicenseServer mode.
    ''' </summary>
    ''' <remarks></remarks>
    Private mFirstEvaluation As Boolean = True
#End Region

#Region "Properties"
    Public Enum StartupModeEnum
        SingleUser
        LicenseServer
    End Enum

#End Region

#Region "Constructor"
    Public Sub New()
        mStartupMode = StartupModeEnum.SingleUser
        ' Guid.Empty stands for "no lab", which is what IsLabToLoad tests.
        mLabToLoadID = Guid.Empty
    End Sub

    Public Sub New(ByVal StartupArgs() As String)
        Me.New()
        EvaluateStartupArguments(StartupArgs)
    End Sub

#End Region

    Public ReadOnly Property StartupMode As StartupModeEnum
        Get
            Return mStartupMode
        End Get
    End Property

    Public ReadOnly Property IsLabToLoad As Boolean
        Get
            Return mLabToLoadID <> Guid.Empty
        End Get
    End Property
    Public ReadOnly Property LabToLoadID As Guid
        Get
            Return mLabToLoadID
        End Get
    End Property

    Public ReadOnly Property FileToLoad As String
        Get
            Return mFileToLoad
        End Get
    End Property

    Public ReadOnly Property IsFileToLoad As Boolean
        Get
            Return Not String.IsNullOrEmpty(mFileToLoad)
        End Get
    End Property

    Public Sub EvaluateStartupArguments(ByVal StartupArgs As String())

        ' A later launch loads only what its own command line names.
        mLabToLoadID = Guid.Empty
        mFileToLoad = Nothing
        If (StartupArgs IsNot Nothing AndAlso StartupArgs.Count > 0) Then

            'search for the /lic switch
            If (StartupArgs(0).Trim.ToLower = "/lic") Then

                'process /lic switch
                If (Not mFirstEvaluation AndAlso mStartupMode = StartupModeEnum.SingleUser) Then
                    Log.Warn("User attempted to launch NetSim in License Server mode after a Single User instance was already running.")
                    Exit Sub
                End If
                mStartupMode = StartupModeEnum.LicenseServer

            ElseIf (Guid.TryParse(StartupArgs(0), mLabToLoadID)) Then
                If (Not mFirstEvaluation AndAlso mStartupMode = StartupModeEnum.LicenseServer) Then
                    Log.Warn("User attempted to launch NetSim in Single User mode after a License Server instance was already running.")
                    mLabToLoadID = Guid.Empty
                    Exit Sub
                End If
                mStartupMode = StartupModeEnum.SingleUser

            ElseIf (StartupArgs(0).Contains("netsim:\\") AndAlso Guid.TryParse(StartupArgs(0).Substring(9, StartupArgs(0).Length - 9), mLabToLoadID)) Then
                If (Not mFirstEvaluation AndAlso mStartupMode = StartupModeEnum.LicenseServer) Then
                    Log.Warn("User attempted to launch NetSim in Single User mode after a License Server instance was already running.")
                    mLabToLoadID = Guid.Empty
                    Exit Sub
                End If
                mStartupMode = StartupModeEnum.SingleUser

            ElseIf IO.File.Exists(StartupArgs(0)) Then
                'User opened a file of known extension from the windows explorer
                If (Not mFirstEvaluation AndAlso mStartupMode = StartupModeEnum.LicenseServer) Then
                    Log.Warn("User attempted to launch NetSim in Single User mode after a License Server instance was already running.")
                    Exit Sub
                End If
                mFileToLoad = StartupArgs(0)
                mStartupMode = StartupModeEnum.SingleUser

            Else
                Log.Warn(String.Format("Unrecognized command line argument; '{0}'", StartupArgs(0)))
            End If

        ElseIf (AppDomain.CurrentDomain.SetupInformation.ActivationArguments IsNot Nothing AndAlso _
                AppDomain.CurrentDomain.SetupInformation.ActivationArguments.ActivationData IsNot Nothing AndAlso _
                AppDomain.CurrentDomain.SetupInformation.ActivationArguments.ActivationData.Length > 0) Then
            If (Guid.TryParse(AppDomain.CurrentDomain.SetupInformation.ActivationArguments.ActivationData(0), mLabToLoadID)) Then
                mStartupMode = StartupModeEnum.SingleUser
            Else
                If AppDomain.CurrentDomain.SetupInformation.ActivationArguments.ActivationData(0) IsNot Nothing Then
                    Dim filename As String = AppDomain.CurrentDomain.SetupInformation.ActivationArguments.ActivationData(0)
                    Dim lUri As New Uri(filename)
                    Dim path As String = lUri.LocalPath
                    mFileToLoad = path
                Else
                    Log.Warn("Unrecognized double-click parameter.")
                End If
            End If
        Else
            'no command line arguments
        End If

        ' The early exits above happen only once this flag is already False, so after any call it
        ' stays False.
        mFirstEvaluation = False

    End Sub
End Class
