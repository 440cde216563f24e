Imports System.IO
Imports Galtarix.Cascade.Project

' Does a project script's part: creates the dialog class, sets it up, shows it and prints what comes back.
Module Program
    <STAThread>
    Sub Main()
        Dim database As New CscDatabase()
        database.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "customers.txt"))

        Dim lookup = CreateObject("DatabaseDialog.DBLookupFuzzy")
        lookup.QueryEvalMode = CscQueryEvalMode.ALL_TOKENS
        lookup.SearchImmediately = True
        lookup.DialogCaption = "Customer look-up"
        lookup.GroupBoxCaption = "Nearest customers"
        lookup.InitialQueryVals = New String() {"Jonson", "Berlin"}

        For Each value As String In lookup.ShowDialog(database, 10)
            Console.WriteLine(value)
        Next
    End Sub
End Module
