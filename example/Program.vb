''' <summary>
''' Calls the function of the browser named by the first argument, for example "GoogleChrome" for
''' GoogleChromeOptimization, with the optional second argument as SettingFolder, and prints each
''' field of the result.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        Dim SettingFolder As String = If(args.Length > 1, args(1), Nothing)
        Dim Result As Object = CallByName(New optimization.optimization, args(0) & "Optimization", CallType.Method, SettingFolder)
        For Each Field In Result.GetType().GetFields()
            Dim Value As Object = Field.GetValue(Result)
            If TypeOf Value Is List(Of String) Then Value = String.Join(", ", CType(Value, List(Of String)))
            Console.WriteLine(Field.Name & " = " & Value)
        Next
    End Sub
End Module
