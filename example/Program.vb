''' <summary>
''' Stands in for the add-in's code that calls the Localization module.
''' Usage: Example.exe windows-language-code text-code [parameters...]
''' </summary>
Module Program

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: Example.exe <windows language code> <text code> [parameters...]")
            Environment.Exit(2)
        End If

        Dim parameters As String() = args.Skip(2).ToArray()

        LanguageCode = args(0)
        Console.WriteLine("LoadDataSet: " & LoadDataSet())
        Console.WriteLine("Language: " & CurrentLanguage.ToString() & " (" & GetCurrentLanguageName() & ")")
        Console.WriteLine(FormatMessage(args(1), parameters))

        ResetDataSet()
        Console.WriteLine("After ResetDataSet: " & FormatMessage(args(1), parameters))
    End Sub

End Module
