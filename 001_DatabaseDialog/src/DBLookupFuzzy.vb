Imports Galtarix.Cascade.Project
Imports Galtarix.Mailroom.Common.DbLookup
Imports Galtarix.Validation

' ComClass gives the class CLASS_ID as its GUID and INTERFACE_ID for its class interface.
<ComClass(DBLookupFuzzy.CLASS_ID, DBLookupFuzzy.INTERFACE_ID)>
Public Class DBLookupFuzzy

#Region "COM GUIDs"
   ' These GUIDs provide the COM identity for this class 
   ' and its COM interfaces. If you change them, existing 
   ' clients will no longer be able to access the class.
   Public Const CLASS_ID As String = "167FA3AE-3CB0-4ae9-8136-49011B9DD853"
   Public Const INTERFACE_ID As String = "C7083A7D-C49B-42a1-A3E9-ADB7BF84B132"
#End Region

#Region "A Class Instance"
   ' A creatable COM class must have a Public Sub New() 
   ' with no parameters, otherwise, the class will not be 
   ' registered in the COM registry and cannot be created 
   ' via CreateObject.
   Public Sub New()
      MyBase.New()
   End Sub
#End Region

#Region "Interface Implementation"
   ''' <summary>
   ''' Specifies how the Query textfield should be evaluated.
   ''' </summary>
   <CLSCompliant(False)>
   Public Property QueryEvalMode() As CscQueryEvalMode

   ''' <summary>
   ''' Specifies the Column to start the Database examination.
   ''' </summary>
   Public Property StartColumn() As Integer

   ''' <summary>
   ''' Defines which columns should be shown. The columns must be
   ''' separated  with a space. E.g. "1 2 3".
   ''' </summary>
   Public Property VisibleColumns() As String

   ''' <summary>
   ''' Defines whether the search should start at once (without
   ''' pressing the search button).
   ''' </summary>
   Public Property SearchImmediately() As Boolean

   ''' <summary>
   ''' Defines the Dialog Caption of the Fuzzy Search Window
   ''' </summary>
   Public Property DialogCaption() As String

   ''' <summary>
   ''' Defines the GroupBox Caption
   ''' </summary>
   Public Property GroupBoxCaption() As String

   ''' <summary>
   ''' Sets/Gets the initial query values. Only used when QueryEvalMode is set
   ''' to ALL_TOKENS or FIRST_TOKEN.
   ''' </summary>
   Public Property InitialQueryVals As String() = New String() {}

   ''' <summary>
   ''' Show the Fuzzy Dialog with given Parameters. The dialog will remain open
   ''' within this method.
   ''' </summary>
   ''' <param name="cscDatabase">Database to search.</param>
   ''' <param name="maxResults">Maximum number of results. Do not specifiy a value
   ''' larger than 1000.</param>
   ''' <returns>Result values.</returns>
   <CLSCompliant(False)>
   Public Function [ShowDialog](ByVal cscDatabase As CscDatabase, ByVal maxResults As Integer) As String()

      Dim st As New SettingsFuzzy
      st.ImmediateSearch = Me.SearchImmediately
      st.DialogCaption = Me.DialogCaption
      st.ListCaption = Me.GroupBoxCaption
      st.QueryEvalMode = Me.QueryEvalMode
      ' The same limit is used for both search and display, so every result found can be shown.
      st.MaxResults = maxResults
      st.ShowResultsByStep = False
      st.OptimizeForPrecision = False
      st.MaxDisplayResults = maxResults
      ' A single character of query text is enough to enable searching.
      st.MinQuerySizeToAllowSearch = 1
      st.DbColumnInfo = SettingsFuzzy.SetupColumnInfo(cscDatabase, Nothing)
      st.VisibleColumns = SettingsFuzzy.GetVisibleColumns(cscDatabase, Nothing)
      ' The tokens are joined with spaces and trimmed, so {"Main", "St"} becomes "Main St". An
      ' empty array leaves an empty string.
      Dim initialQuery = String.Empty
      If Me.InitialQueryVals.Length > 0 Then
         For i As Integer = 0 To Me.InitialQueryVals.Length - 1
            initialQuery = initialQuery & Me.InitialQueryVals(i) & " "
         Next
      End If
      st.ImmediateSearchValueSearchedInAllColumns = initialQuery.Trim()

      Dim lookup As New Galtarix.Mailroom.Common.DbLookup.DbLookupFuzzy
      ' The library raises ShowSearchDialog to get user input. This handler answers it with
      ' DbLookupFuzzyDialog and writes the chosen table back through the ByRef argument.
      AddHandler lookup.ShowSearchDialog, AddressOf dbLookupFuzzy_ShowSearchDialog
      Dim result As ResultTable = lookup.ExecuteSearch(cscDatabase, st)
      ' COM callers get a zero-length array rather than Nothing when no table comes back.
      If result Is Nothing Then Return New String() {}
      ' Only the first row is returned, even when several records matched.
      Return result.GetRowValues(0).ToArray()
   End Function

   Private Shared Sub dbLookupFuzzy_ShowSearchDialog(ByVal cscDatabase As CscDatabase, ByVal settings As SettingsFuzzy, ByRef resultTable As ResultTable)
      ' With Nothing as owner, the dialog has no parent window.
      resultTable = DbLookupFuzzyDialog.Show(Nothing, settings, cscDatabase, resultTable)
   End Sub

#End Region

End Class
