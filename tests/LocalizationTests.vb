Imports Xunit

''' <summary>
''' The module keeps its state in shared fields, so all its tests stay in this one class,
''' which xunit runs one test at a time.
''' </summary>
Public Class LocalizationTests

    <Fact>
    Public Sub LanguageCodeSetsCurrentLanguageAndItsColumnName()
        LanguageCode = 1033
        Assert.Equal(Localization.Language.Language0, CurrentLanguage)
        Assert.Equal("English", GetCurrentLanguageName())
        Assert.False(IsExtendedLanguage)
    End Sub

    <Fact>
    Public Sub LanguageCodeTakesNothingAsZeroAndRefusesText()
        ' Nothing becomes zero when assigned, and zero gives the same English name as 1033.
        LanguageCode = Nothing
        Assert.Equal("English", GetCurrentLanguageName())
        ' Text that is not a number cannot be converted to the code, so the assignment throws.
        Assert.Throws(Of InvalidCastException)(Sub() LanguageCode = "abc")
    End Sub

    <Fact>
    Public Sub LoadDataSetReadsTheTextTableFromTheResource()
        Assert.True(LoadDataSet())
        Assert.Equal("Welcome, Mario!", FormatMessage("a01", "Mario"))
    End Sub

    <Fact>
    Public Sub FormatMessageFillsEachParameterInTheCurrentLanguagesText()
        LanguageCode = 1033
        ' Loads again because xunit does not run tests in a set order, and an earlier test may
        ' have reset the table.
        LoadDataSet()
        Assert.Equal("3 of 5 files loaded.", FormatMessage("a02", "3", "5"))
    End Sub

    <Fact>
    Public Sub FormatMessageGivesBackACodeTheTableLacksWithItsParametersFilled()
        LoadDataSet()
        ' The text after the code is still filled, with the first parameter replacing "[1".
        Assert.Equal("z99 Mario", FormatMessage("z99 [1", "Mario"))
    End Sub

    <Fact>
    Public Sub ResetDataSetDropsTheTable()
        LoadDataSet()
        ResetDataSet()
        ' Once reset, the code comes back as the result without its parameter.
        Assert.Equal("a01", FormatMessage("a01", "Mario"))
    End Sub

End Class
