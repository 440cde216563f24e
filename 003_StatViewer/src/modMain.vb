Imports System.IO
Imports System.Threading
Imports System.Reflection
Imports Galtarix.OEM
Imports Galtarix.Shared
Imports System.Resources
Imports Galtarix.Transformation.Shared.Registry

Module modMain

    Friend Const ROOT_NAMESPACE As String = "StatViewer"

    ' Our IOEM is in the modMain, so that each namespace can have an unique IOEM Object
    Friend m_IOEM As IOemStatisticsViewer

#Region "User settings"

    Private Const REG_SECTION As String = "Statistics"

    Friend m_LastDBPath As String
    Friend m_LastSqlConnStr As String
    Friend m_nExplorerbarWidth As Integer

    ''' <summary>
    ''' Whatever these hold when Main ends is written back to the registry by SaveUserSettings.
    ''' </summary>
    Friend m_nXPos As Integer
    Friend m_nYPos As Integer
    Friend m_nHeight As Integer
    Friend m_nWidth As Integer
    Friend m_eWindowState As FormWindowState

    Private Sub LoadUserSettings()
        m_LastDBPath = RegistryAccessor.Instance.GetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "LastDBPath", "c:\Statistics")
        m_LastSqlConnStr = RegistryAccessor.Instance.GetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "LastSqlConnStr", "")
        m_nExplorerbarWidth = RegistryAccessor.Instance.GetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "ExplorerBarWidth", 100)
        ' A missing value yields the string default "-1", which is converted to Integer on
        ' assignment.
        m_nXPos = RegistryAccessor.Instance.GetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "XPos", "-1")
        m_nYPos = RegistryAccessor.Instance.GetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "YPos", "-1")
        m_nHeight = RegistryAccessor.Instance.GetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "Height", "-1")
        m_nWidth = RegistryAccessor.Instance.GetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "Width", "-1")
        m_eWindowState = RegistryAccessor.Instance.GetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "WindowState", "0") ' 0 = Normal
    End Sub

    Private Sub SaveUserSettings()
        RegistryAccessor.Instance.SetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "LastDBPath", m_LastDBPath)
        RegistryAccessor.Instance.SetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "LastSqlConnStr", m_LastSqlConnStr)
        RegistryAccessor.Instance.SetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "ExplorerBarWidth", m_nExplorerbarWidth)
        ' The enum is stored as an integer so LoadUserSettings reads back the same number it
        ' wrote.
        RegistryAccessor.Instance.SetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "WindowState", CInt(m_eWindowState))
        RegistryAccessor.Instance.SetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "XPos", m_nXPos)
        RegistryAccessor.Instance.SetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "YPos", m_nYPos)
        RegistryAccessor.Instance.SetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "Height", m_nHeight)
        RegistryAccessor.Instance.SetValue("SOFTWARE\Galtarix\Transformation\4.0\\" & REG_SECTION, "Width", m_nWidth)
    End Sub

#End Region

    ''' <summary>
    ''' The base name must match the embedded resource name exactly, or each GetString call fails
    ''' and the startup error messages cannot be shown.
    ''' </summary>
    Private m_oResMgr As ResourceManager = New ResourceManager("StatViewer.modMain_lng", GetType(modMain).Module.Assembly)

    ''' <summary>
    ''' While this is True, an exception that escapes Application.Run is not reported to the user.
    ''' </summary>
    Friend g_ClosingApplication As Boolean = False

    Private pfrmMain As frmMain

    Public Interface IRefresh

        Sub Refresh()

    End Interface

    Public Interface IReport

        Property Initialized() As Boolean
        Sub SetupDatabase(ByVal oConnection As System.Data.OleDb.OleDbConnection)
        ReadOnly Property ReportLoaded() As Boolean

    End Interface

    ''' <summary>
    ''' Handles unhandled exceptions on the main thread.
    ''' </summary>
    Friend Class CustomExceptionHandler

        ''' <summary>
        ''' Custom "Unhandled Exception" handler (for main thread).
        ''' </summary>
        Public Sub OnThreadException(ByVal sender As Object, ByVal t As ThreadExceptionEventArgs)
            ' Cancel is the default, so the app only exits here on an explicit Abort or when the
            ' error dialog itself fails.
            Dim oResult As DialogResult = DialogResult.Cancel
            Try
                oResult = dlgErrorMessage.ShowErrorEx(t.Exception, "", "")
            Catch
                Try
                    ' The result of this fallback box is ignored; the Finally exits the app
                    ' whatever the user picks.
                    MessageBox.Show("Fatal Error", "Fatal Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Stop)
                Finally
                    Application.Exit()
                End Try
            End Try

            ' Any result other than Abort keeps the message loop running.
            If oResult = DialogResult.Abort Then
                Application.Exit()
            End If
        End Sub
    End Class

    Public Sub ResumeStartUp()
        m_IOEM.HideSplash()
    End Sub

    ''' <summary>
    ''' The main entry point for the application. Called by .NET's startup logic, and otherwise pretty useless
    ''' </summary>
    <STAThread()> Public Sub Main()
        ' Initialize culture information based on settings stored in register.
        Try
            ' A culture failure is shown but does not stop startup.
            Culture.InitializeCulture("SOFTWARE\Galtarix\Transformation\4.0")
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        ' Init ApplicationException here no matter if nonDebug mode
        AddHandler Application.ThreadException, AddressOf New CustomExceptionHandler().OnThreadException

        ' Set up OEM, get rid of the splash screen and start the application
        Dim strAssemblyLocation As String = Assembly.GetExecutingAssembly.Location
        ' For "C:\App\StatViewer.exe" (or "/opt/App/StatViewer.exe") this gives "C:\App", with no
        ' trailing separator, so the file names below start with "\".
        Dim strExeLocation As String = strAssemblyLocation.Substring(0, strAssemblyLocation.LastIndexOfAny({"\"c, "/"c}))

        ' Check if Galtarix.OEM.Product.dll is present in this folder
        ' Note: This is only a precaution. Even if this file is missing, this can normally only occur in the following cases:
        ' a) the Executable is not located in the bin folder in the Vb.Net project
        ' b) the Executable is distributed without Galtarix.OEM.Product.dll
        If Not File.Exists(strExeLocation + "\Galtarix.OEM.Product.dll") Then
            MessageBox.Show(String.Format(m_oResMgr.GetString("ErrorGaltarixOEMProductDllMissing"), "Galtarix.OEM.Product", strExeLocation),
                              "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' Use the OemInfo object to initialize the OEM layer and supplying it with the path
        ' in the object brackets you can specify the registry branch the OEM layer settings can be found
        Dim oOEM As OemInfo = New OemInfo()

        ' A failure here returns before the splash is shown, so nothing needs to hide it.
        Try
            ' Init the basic settings
            m_IOEM = oOEM.InitStatisticalViewerResources(strExeLocation)
        Catch ex As System.Exception
            ' Something went wrong, just exit the app
            MessageBox.Show(m_oResMgr.GetString("ErrorStartingApplication") + vbCrLf + ex.Message + vbCrLf +
                                                m_oResMgr.GetString("ErrorContactYourAdministrator"), "",
                              MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' Initialization can also fail by returning Nothing instead of throwing.
        If m_IOEM Is Nothing Then
            ' Something went wrong, just exit the app
            MessageBox.Show(m_oResMgr.GetString("ErrorStartingApplicationOEM"), "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' The splash stays up until ResumeStartUp calls HideSplash.
        m_IOEM.ShowSplash()

        ' Load global settings
        LoadUserSettings()

        ' Lets pending messages, such as the splash painting, be processed before the main form is
        ' built.
        Application.DoEvents()

        ' Settings are already loaded when the form is constructed.
        pfrmMain = New frmMain()

        ' Run blocks until the main form closes. Settings are saved afterwards even if an
        ' exception was caught here.
        Try
            Application.Run(pfrmMain)
        Catch ex As Exception
            If g_ClosingApplication = False Then
                dlgErrorMessage.ShowErrorEx(ex, "", "")
            End If
        End Try

        ' Save global settings
        SaveUserSettings()

        GC.Collect()

        ' Release culture resources.
        Culture.UninitializeCulture()

    End Sub

End Module
