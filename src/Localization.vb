' Keeps the active language and turns text codes into translated strings taken from an XML data
' set stored as an embedded resource, and also holds a small ODBC query layer. The LanguageCode
' setter converts a numeric code to a name through GetLcidLanguageName and stores the first
' Language member whose name that text begins with. GetCurrentLanguageName turns the active
' language into a column name, and FormatMessage hands it to Translate, which finds the row for
' the code and fills in the "[n" placeholders. LoadDataSet must run before any translation comes
' from the data. Until then, and after ResetDataSet, Translate returns only the code with its
' placeholders filled. ExecuteQuery and RunNonQuery each open their own connection through
' OpenConnection and close it in their Finally block.
Imports System.Data.Odbc

Friend Module Localization

    ''' <summary>
    ''' Elenco delle lingue disponibili
    ''' </summary>
    Public Enum Language As Integer
        ''' <summary>
        ''' The numeric values run from 0 to 24 with no gaps, which lets the LanguageCode setter
        ''' step through the members in ascending order with a plain For loop.
        ''' </summary>
        Language0 = 0
        Language1 = 1
        Language2 = 2
        Language3 = 3
        Language4 = 4
        Language5 = 5
        Language6 = 6
        Language7 = 7
        Language8 = 8
        Language9 = 9
        Language10 = 10
        Language11 = 11
        Language12 = 12
        Language13 = 13
        Language14 = 14
        Language15 = 15
        Language16 = 16
        Language17 = 17
        Language18 = 18
        Language19 = 19
        Language20 = 20
        Language21 = 21
        Language22 = 22
        Language23 = 23
        Language24 = 24
    End Enum

    ''' <summary>
    ''' Starts at Language0, which GetCurrentLanguageName sends to its Case Else branch, so until a
    ''' code is set translations are read from the "English" column.
    ''' </summary>
    Dim activeLanguage As Language = Language.Language0

    ''' <summary>
    ''' Holds the texts read by LoadDataSet. Translate reads only the first table, looking rows up
    ''' by their Campo column and taking the column named after the active language. The field is
    ''' Nothing before loading and after ResetDataSet.
    ''' </summary>
    Dim textData As DataSet = Nothing

    Dim enabledFlag As Boolean

    Dim openConnections As New List(Of String)

    Public ReadOnly Property IsExtendedLanguage As Boolean
        Get
            ' Only Language22 and Language23 give True; every other member, including the default
            ' Language0, gives False.
            Select Case activeLanguage
                Case Language.Language22, Language.Language23
                    Return True
            End Select
            Return False
        End Get
    End Property

    Public ReadOnly Property CurrentLanguage() As Language
        Get
            Return activeLanguage
        End Get
    End Property

    ''' <summary>
    ''' The value can be a number or anything CInt accepts, such as the string "1033". A value that
    ''' can't be converted throws before activeLanguage is touched.
    ''' </summary>
    Public WriteOnly Property LanguageCode() As Object
        Set(value As Object)
            Dim languageName As String = GetLcidLanguageName(CInt(value))

            ' Names such as Language1 are prefixes of Language10 to Language19, so the ascending
            ' order and the Exit For decide which member wins: the lowest-numbered match is kept.
            ' If no member matches, activeLanguage keeps its previous value.
            For lang As Language = Language.Language0 To Language.Language24
                ' Both sides are lower-cased, so the prefix test ignores case; the text compared
                ' is the enum member's own name as produced by ToString.
                If languageName.ToLower.StartsWith(lang.ToString.ToLower) Then
                    activeLanguage = lang
                    Exit For
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Maps an integer to a language name with one Select Case. Select Case takes the first Case
    ''' that matches, several codes share the same name, and the strings are returned exactly as
    ''' written, leading spaces included. The result only matters to the prefix test in the
    ''' LanguageCode setter.
    ''' </summary>
    Private Function GetLcidLanguageName(lcid As Integer) As String
        Select Case lcid
            Case 4096
                Return "Afrikaans"
            Case 54
                Return "Albanian"
            Case 1078
                Return "Albanian"
            Case 28
                Return "Amharic"
            Case 1052
                Return "Amharic"
            Case 132
                Return "Arabic Unitag"
            Case 1156
                Return "Arabic Unitag"
            Case 94
                Return "Armenian Unitag"
            Case 1118
                Return "Armenian Unitag"
            Case 1
                Return "Arabic"
            Case 3073
                Return "Arabic"
            Case 2049
                Return "Arabic"
            Case 4097
                Return "Arabic"
            Case 1025
                Return "Arabic"
            Case 43
                Return "Azeri"
            Case 1067
                Return "Azeri"
            Case 77
                Return "Bahasa Indonesia"
            Case 1101
                Return "Bahasa Indonesia"
            Case 2092
                Return "Belarussian"
            Case 44
                Return "Bengali"
            Case 1068
                Return "Bengali"
            Case 69
                Return "Bengali"
            Case 2117
                Return "Bengali"
            Case 1093
                Return "Bengali"
            Case 109
                Return "Bosnian"
            Case 1133
                Return "Bosnian"
            Case 45
                Return "Bulgarian"
            Case 1069
                Return "Bulgarian"
            Case 35
                Return "Byelorussian"
            Case 1059
                Return "Byelorussian"
            Case 126
                Return "Cherokee"
            Case 1150
                Return "Cherokee"
            Case 2
                Return "Catalan"
            Case 1026
                Return "Catalan"
            Case 85
                Return "Chinese Simplified"
            Case 1109
                Return "Chinese Simplified"
            Case 3
                Return "Chinese Traditional (next to Miao)"
            Case 1027
                Return "Chinese Traditional (next to Miao)"
            Case 146
                Return "Chinese Traditional (next to Miao)"
            Case 1170
                Return "Chinese Traditional (next to Miao)"
            Case 92
                Return "Cornish"
            Case 1116
                Return "Cornish"
            Case 4
                Return "Chinese"
            Case 2052
                Return "Chinese"
            Case 4100
                Return "Chinese"
            Case 3076
                Return "Chinese"
            Case 1028
                Return "Chinese"
            Case 131
                Return "CroSaaloan"
            Case 1155
                Return "CroSaaloan"
            Case 26
                Return "Croatian"
            Case 1050
                Return "Croatian"
            Case 5
                Return "Czech"
            Case 1029
                Return "Czech"
            Case 6
                Return "Danish"
            Case 1030
                Return "Danish"
            Case 140
                Return "Divehi Maldivian"
            Case 1164
                Return "Divehi Maldivian"
            Case 101
                Return "Croatian"
            Case 1125
                Return "Croatian"
            Case 19
                Return "Dutch"
            Case 2067
                Return "Dutch"
            Case 1043
                Return "Dutch"
            Case 3153
                Return "Dutch Beneluxattement"
            Case 9
                Return "English"
            Case 3081
                Return "English"
            Case 4105
                Return "English"
            Case 2057
                Return "English"
            Case 1033
                Return "English"
            Case 37
                Return "Estonian"
            Case 1061
                Return "Estonian"
            Case 56
                Return "Faroese"
            Case 1080
                Return "Faroese"
            Case 100
                Return "Filipino"
            Case 1124
                Return "Filipino"
            Case 11
                Return "Finnish"
            Case 1035
                Return "Finnish"
            Case 12
                Return "French"
            Case 2060
                Return "French"
            Case 3084
                Return "French"
            Case 1036
                Return "French"
            Case 4108
                Return "French"
            Case 98
                Return "Fulfulde"
            Case 1122
                Return "Fulfulde"
            Case 103
                Return "Ga"
            Case 2151
                Return "Ga"
            Case 86
                Return "Galician"
            Case 1110
                Return "Galician"
            Case 55
                Return "   (Fars)"
            Case 1079
                Return "   (Fars)"
            Case 7
                Return "German"
            Case 3079
                Return "German"
            Case 1031
                Return "German"
            Case 4103
                Return "German"
            Case 2055
                Return "German"
            Case 8
                Return "Greek"
            Case 1032
                Return "Greek"
            Case 111
                Return "Hawaiian"
            Case 1135
                Return "Hawaiian"
            Case 116
                Return "Hebrew"
            Case 1140
                Return "Hebrew"
            Case 71
                Return "Hindi"
            Case 1095
                Return "Hindi"
            Case 104
                Return "Hungarian"
            Case 1128
                Return "Hungarian"
            Case 117
                Return "Icelandic"
            Case 1141
                Return "Icelandic"
            Case 13
                Return "Inuktitut Syllabics"
            Case 1037
                Return "Inuktitut Syllabics"
            Case 57
                Return "Indonesian"
            Case 1081
                Return "Indonesian"
            Case 14
                Return "Irish"
            Case 1038
                Return "Irish"
            Case 15
                Return "Italian"
            Case 1039
                Return "Italian"
            Case 112
                Return "Japanese"
            Case 1136
                Return "Japanese"
            Case 33
                Return "Kannada"
            Case 1057
                Return "Kannada"
            Case 93
                Return "Kashmiri"
            Case 2141
                Return "Kashmiri"
            Case 1117
                Return "Kashmiri"
            Case 60
                Return "Kazak"
            Case 2108
                Return "Kazak"
            Case 16
                Return "Khmer"
            Case 1040
                Return "Khmer"
            Case 2064
                Return "Khmer"
            Case 17
                Return "Korean"
            Case 1041
                Return "Korean"
            Case 75
                Return "Kyrgyz"
            Case 1099
                Return "Kyrgyz"
            Case 96
                Return "Lao"
            Case 1120
                Return "Lao"
            Case 63
                Return "Latvian"
            Case 1087
                Return "Latvian"
            Case 83
                Return "Latvian"
            Case 1107
                Return "Latvian"
            Case 134
                Return "Latvian"
            Case 1158
                Return "Latvian"
            Case 135
                Return "Latvian"
            Case 1159
                Return "Latvian"
            Case 65
                Return "Coco"
            Case 1089
                Return "Coco"
            Case 87
                Return "Lithuanian"
            Case 1111
                Return "Lithuanian"
            Case 18
                Return "Macedonian"
            Case 1042
                Return "Macedonian"
            Case 64
                Return "Malay"
            Case 1088
                Return "Malay"
            Case 84
                Return "Malay"
            Case 1108
                Return "Malay"
            Case 38
                Return "Malayalam"
            Case 1062
                Return "Malayalam"
            Case 39
                Return "Italian"
            Case 1063
                Return "Italian"
            Case 2094
                Return "Marathi"
            Case 110
                Return "Mongolian Cyrillic"
            Case 1134
                Return "Mongolian Cyrillic"
            Case 47
                Return "Mangolian Cyrillic"
            Case 1071
                Return "Mangolian Cyrillic"
            Case 62
                Return "Mongolian Cyrillic"
            Case 2110
                Return "Mongolian Cyrillic"
            Case 1086
                Return "Mongolian Cyrillic"
            Case 76
                Return "Urdu"
            Case 1100
                Return "Urdu"
            Case 58
                Return "Tamaziaght (Berber)"
            Case 1082
                Return "Tamaziaght (Berber)"
            Case 129
                Return "Urdu"
            Case 1153
                Return "Urdu"
            Case 122
                Return "Mongolian Cyrillic"
            Case 1146
                Return "Mongolian Cyrillic"
            Case 78
                Return "Urdu"
            Case 1102
                Return "Urdu"
            Case 124
                Return "Mongolian Cyrillic"
            Case 1148
                Return "Mongolian Cyrillic"
            Case 80
                Return "Urdu"
            Case 1104
                Return "Urdu"
            Case 2128
                Return "Nepali (Nepal)"
            Case 3152
                Return "Nepali (Nepal)"
            Case 97
                Return "Nepali (India)"
            Case 2145
                Return "Nepali (India)"
            Case 1121
                Return "Nepali (India)"
            Case 20
                Return "Norwegian"
            Case 1044
                Return "Norwegian"
            Case 2068
                Return "Norwegian"
            Case 130
                Return "Ojibway"
            Case 1154
                Return "Ojibway"
            Case 72
                Return "Oriya"
            Case 1096
                Return "Oriya"
            Case 114
                Return "Pashyo"
            Case 1138
                Return "Pashyo"
            Case 99
                Return "Persian (Fars)"
            Case 1123
                Return "Persian (Fars)"
            Case 41
                Return "Persian (Fars)"
            Case 1065
                Return "Persian (Fars)"
            Case 21
                Return "Polish"
            Case 1045
                Return "Polish"
            Case 22
                Return "Portuguese"
            Case 1046
                Return "Portuguese"
            Case 2070
                Return "Portuguese"
            Case 1534
                Return "Quecha"
            Case 1281
                Return "Quecha"
            Case 2559
                Return "Quecha"
            Case 70
                Return "Rhaeto-Romanic"
            Case 1094
                Return "Rhaeto-Romanic"
            Case 2118
                Return "Rhaeto-Romanic"
            Case 107
                Return "Rundi"
            Case 1131
                Return "Rundi"
            Case 2155
                Return "Rundi"
            Case 3179
                Return "Rundi"
            Case 24
                Return "Color"
            Case 2072
                Return "Color"
            Case 1048
                Return "Color"
            Case 23
                Return "Russian"
            Case 1047
                Return "Russian"
            Case 25
                Return "Sami"
            Case 2073
                Return "Sami"
            Case 1049
                Return "Sami"
            Case 133
                Return "Sakha"
            Case 1157
                Return "Sakha"
            Case 59
                Return "Sami"
            Case 3131
                Return "Sami"
            Case 1083
                Return "Sami"
            Case 2107
                Return "Sami"
            Case 79
                Return "Sanskrit"
            Case 1103
                Return "Sanskrit"
            Case 145
                Return "Syriac"
            Case 1169
                Return "Syriac"
            Case 3098
                Return "   (Serbian)"
            Case 2074
                Return "   (Serbian)"
            Case 108
                Return "Chiluba"
            Case 1132
                Return "Chiluba"
            Case 50
                Return "Setswana/Tswana"
            Case 2098
                Return "Setswana/Tswana"
            Case 1074
                Return "Setswana/Tswana"
            Case 89
                Return "Sinhalese"
            Case 2137
                Return "Sinhalese"
            Case 91
                Return "Sindhi"
            Case 1115
                Return "Sindhi"
            Case 27
                Return "Slovak"
            Case 1051
                Return "Slovak"
            Case 36
                Return "Slovenian"
            Case 1060
                Return "Slovenian"
            Case 119
                Return "Somali"
            Case 1143
                Return "Somali"
            Case 48
                Return "Sorbian"
            Case 1072
                Return "Sorbian"
            Case 10
                Return "Spanish"
            Case 4106
                Return "Spanish"
            Case 2058
                Return "Spanish"
            Case 1034
                Return "Spanish"
            Case 3082
                Return "Spanish"
            Case 29
                Return "Maltese"
            Case 2077
                Return "Maltese"
            Case 1053
                Return "Maltese"
            Case 90
                Return "Maltese"
            Case 1114
                Return "Maltese"
            Case 40
                Return "Maltese"
            Case 1064
                Return "Maltese"
            Case 95
                Return "Maltese"
            Case 2143
                Return "Maltese"
            Case 73
                Return "Maltese"
            Case 1097
                Return "Maltese"
            Case 2121
                Return "Maltese"
            Case 68
                Return "Maltese"
            Case 1092
                Return "Maltese"
            Case 74
                Return "Maltese"
            Case 1098
                Return "Maltese"
            Case 30
                Return "Maltese"
            Case 1054
                Return "Maltese"
            Case 81
                Return "Maltese"
            Case 1105
                Return "Maltese"
            Case 115
                Return "Taginag"
            Case 2163
                Return "Taginag"
            Case 1139
                Return "Taginag"
            Case 49
                Return "Tamil"
            Case 1073
                Return "Tamil"
            Case 31
                Return "Tatar"
            Case 1055
                Return "Tatar"
            Case 66
                Return "Telegu"
            Case 1090
                Return "Telegu"
            Case 34
                Return "Thai"
            Case 1058
                Return "Thai"
            Case 46
                Return "Tswane"
            Case 1070
                Return "Tswane"
            Case 32
                Return "Turkisk"
            Case 2080
                Return "Turkisk"
            Case 1056
                Return "Turkisk"
            Case 128
                Return "Turkmen"
            Case 1152
                Return "Turkmen"
            Case 2115
                Return "Serbo-Croatian"
            Case 67
                Return "Ukrainian"
            Case 1091
                Return "Ukrainian"
            Case 2051
                Return "Urdu"
            Case 51
                Return "Venda"
            Case 1075
                Return "Venda"
            Case 42
                Return "Vietnamese"
            Case 1066
                Return "Vietnamese"
            Case 82
                Return "Welsh"
            Case 1106
                Return "Welsh"
            Case 136
                Return "Welsh"
            Case 1160
                Return "Welsh"
            Case 52
                Return "Welsch"
            Case 1076
                Return "Welsch"
            Case 120
                Return "Weopon"
            Case 1144
                Return "Weopon"
            Case 106
                Return "Weopon"
            Case 1130
                Return "Weopon"
            Case 53
                Return "Weopon"
            Case 1077
                Return "Weopon"

            Case 5121
                Return "Arabic"
            Case 6145
                Return "Arabic"
            Case 8193
                Return "Arabic"
            Case 10241
                Return "Arabic"
            Case 7169
                Return "Arabic"
            Case 9217
                Return "Arabic"
            Case 8218
                Return "Catalan"
            Case 5146
                Return "Croatian"
            Case 5124
                Return "Chinese"
            Case 4122
                Return "Croatian"
            Case 10249
                Return "English"
            Case 9225
                Return "English"
            Case 6153
                Return "English"
            Case 8201
                Return "English"
            Case 5129
                Return "English"
            Case 7177
                Return "English"
            Case 9228
                Return "French"
            Case 5132
                Return "French"
            Case 6156
                Return "French"
            Case 8204
                Return "French"
            Case 10252
                Return "French"
            Case 5127
                Return "German"
            Case 9275
                Return "Inari Sami"
            Case 4155
                Return "Irish"
            Case 5179
                Return "Irish"
            Case 8251
                Return "Isaac Sami"
            Case 6203
                Return "Italian"
            Case 7227
                Return "Italian"
            Case 7194
                Return "   (Serbian)"
            Case 10266
                Return "   (Serbian)"
            Case 6170
                Return "   (Serbian)"
            Case 9242
                Return "   (Serbian)"
            Case 8202
                Return "Spanish"
            Case 9226
                Return "Spanish"
            Case 5130
                Return "Spanish"
            Case 7178
                Return "Spanish"
            Case 6154
                Return "Spanish"
            Case 10250
                Return "Spanish"

            Case 11265
                Return "Arabic"
            Case 11273
                Return "English"
            Case 11274
                Return "Spanish"
            Case 11276
                Return "French"
            Case 11290
                Return "   (Serbian)"
            Case 12289
                Return "Arabic"
            Case 12297
                Return "English"
            Case 12298
                Return "Spanish"
            Case 12300
                Return "French"
            Case 12314
                Return "   (Serbian)"
            Case 13313
                Return "Arabic"
            Case 13321
                Return "English"
            Case 13322
                Return "Spanish"
            Case 13324
                Return "French"
            Case 14337
                Return "Arabic"
            Case 14346
                Return "Spanish"
            Case 14348
                Return "French"
            Case 15361
                Return "Arabic"
            Case 15369
                Return "English"
            Case 15370
                Return "Spanish"
            Case 15372
                Return "French"
            Case 16385
                Return "Arabic"
            Case 16393
                Return "English"
            Case 16394
                Return "Spanish"
            Case 17417
                Return "English"
            Case 17418
                Return "Spanish"
            Case 18441
                Return "English"
            Case 18442
                Return "Spanish"
            Case 19466
                Return "Spanish"
            Case 20490
                Return "Spanish"
            Case 21514
                Return "Spanish"
            Case 22538
                Return "Spanish"
            Case 23562
                Return "Spanish"
            Case 25626
                Return "Catalan"

            Case 26650
                Return "Croatian"
            Case 27674
                Return "   (Serbian)"
            Case 28698
                Return "   (Serbian)"
            Case 28731
                Return "Inari Sami"
            Case 29740
                Return "Belarussian"
            Case 29755
                Return "Isaac Sami"
            Case 30724
                Return "Chinese"
            Case 30740
                Return "Norwegian"
            Case 30746
                Return "Croatian"
            Case 30764
                Return "Bengali"
            Case 30779
                Return "Italian"
            Case 30787
                Return "Serbo-Croatian"
            Case 30800
                Return "Urdu"

            Case 30813
                Return "Kashmiri"
            Case 31748
                Return "Chinese"
            Case 31764
                Return "Norwegian"
            Case 31770
                Return "   (Serbian)"
            Case 31784
                Return "Maltese"
            Case 31790
                Return "Marathi"
            Case 31803
                Return "Irish"

            Case 31811
                Return "Ukrainian"
            Case 31814
                Return "Rhaeto-Romanic"
            Case 31824
                Return "Nepali (Nepal)"

            Case 31836
                Return "Cornish"
            Case 31837
                Return "Kashmiri"
            Case 31833
                Return "Sinhalese"
            Case 31839
                Return "Maltese"
            Case 31847
                Return "Ga"
            Case 31848
                Return "Hungarian"
            Case 31890
                Return "Chinese Traditional (next to Miao)"
        End Select
        ' Any code not listed above, including zero and negative values, falls through to
        ' "English".
        Return "English"
    End Function

    ''' <summary>
    ''' Restituisce la traduzione della Lingua corrente
    ''' </summary>
    Function GetCurrentLanguageName() As String
        ' The string returned is used by FormatMessage as a column name in the text table, so it
        ' has to match a column header in the resource exactly, case included.
        Select Case activeLanguage
            Case Language.Language1
                Return "Inglese"
            Case Language.Language2
                Return "Italiano"
            Case Language.Language3
                Return "Tedesco"
            Case Language.Language4
                Return "Francese"
            Case Language.Language5
                Return "Spagnolo"
            Case Language.Language6
                Return "Portoghese"
            Case Language.Language7
                Return "Rumeno"
            Case Language.Language8
                Return "Sloveno"
            Case Language.Language9
                Return "Portoghese_Bra"
            Case Language.Language10
                Return "ZhongWen_PTRC"
            Case Language.Language11
                Return "Giapponese"
            Case Language.Language12
                Return "Filippino"
            Case Language.Language13
                Return "Danese"
            Case Language.Language14
                Return "Norvegese"
            Case Language.Language15
                Return "Svedese"
            Case Language.Language16
                Return "Finlandese"
            Case Language.Language17
                Return "Catalana"
            Case Language.Language18
                Return "Indonesia"
            Case Language.Language19
                Return "Olandese"
            Case Language.Language20
                Return "Ceco"
            Case Language.Language21
                Return "Ungherese"
            Case Language.Language22
                Return "Canadese"
            Case Language.Language23
                Return "Turco"
            Case Language.Language24
                Return "Vietnamita"
            ' Language0 has no Case of its own and lands here, as would any integer cast to
            ' Language outside 0 to 24.
            Case Else
                Return "English"
        End Select
    End Function

    ''' <summary>
    ''' Carica i Testi nel DataSet
    ''' </summary>
    Function LoadDataSet() As Boolean
        Try
            ' Reads the whole resource into memory. If the resource can't be read, the exception
            ' goes to the Catch and textData keeps whatever it held before the call.
            Dim data As Byte() = My.Resources.ResourceBytes

            ' textData is replaced before ReadXml runs. A failure while parsing therefore leaves a
            ' new, empty or partly filled DataSet in the field, and Translate then falls back to
            ' the code when it can't find a table, row or column.
            textData = New DataSet("Dati")
            Using stream As New IO.MemoryStream(data)
                ' ReadXml builds the tables and columns from the XML itself, so the column names
                ' Translate relies on come from the resource content.
                textData.ReadXml(stream)
                stream.Close()
            End Using
            data = Nothing

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Property IsEnabled() As Boolean
        Get
            Return enabledFlag
        End Get
        Set(value As Boolean)
            enabledFlag = value
        End Set
    End Property

    ''' <summary>
    ''' Svuota il DataSet con i Testi
    ''' </summary>
    Sub ResetDataSet()
        ' Clear empties the tables only when a DataSet exists, so calling this twice or before
        ' LoadDataSet does no harm.
        If textData IsNot Nothing Then
            textData.Clear()
        End If

        ' With the field set to Nothing, Translate skips the lookup and returns the code with its
        ' placeholders filled until LoadDataSet runs again.
        textData = Nothing
    End Sub

    ''' <summary>
    ''' Restituisce la traduzione di un Testo inserendo eventuali parametri
    ''' [text]=Codice Testo da restituire (a01, a02, ...)
    ''' </summary>
    Function FormatMessage(text As String, ParamArray args() As String) As String
        ' The column comes from the active language at the moment of the call, so a later change
        ' through LanguageCode affects only later messages. The code is passed unchanged as both
        ' the lookup key and the fallback text.
        Return Translate(text, GetCurrentLanguageName, args)
    End Function

    ''' <summary>
    ''' Prepares a code for use inside the single-quoted filter in Translate. Each double-quote
    ''' character becomes two single-quote characters, so a"b becomes a''b. Nothing and the empty
    ''' string both give String.Empty.
    ''' </summary>
    Private Function EscapeValue(text As String) As String
        Dim escaped As String

        ' Len returns 0 for Nothing, and the implicit conversion treats any nonzero length as
        ' True, so the Replace call is never made on Nothing.
        If Len(text) Then
            escaped = text.Replace("""", "''")
        Else
            escaped = String.Empty
        End If

        Return escaped
    End Function

    ''' <summary>
    ''' Traduce il Testo inserendo eventuali parametri
    ''' [text]=Codice Testo da restituire (a01, a02, ...)
    ''' [languageColumn]=Lingua in cui tradurre
    ''' </summary>
    Private Function Translate(text As String, ByRef languageColumn As String, ParamArray args() As String) As String
        ' The code starts as the fallback result. If no translation is found, the caller gets the
        ' code itself with its placeholders filled in.
        Dim result As String = text

        ' Replacement runs in descending order over the whole string, so "[10" is filled before
        ' the "[1" pass can reach it. An argument that itself contains "[1" is changed again by a
        ' later pass.
        For index As Integer = args.Length - 1 To 0 Step -1
            result = result.Replace("[" & (index + 1), args(index))
        Next

        Try
            ' Without loaded data the lookup is skipped and the placeholder-filled code is
            ' returned.
            If textData Is Nothing = False Then
                ' The filter uses the original code, not the version with arguments already
                ' substituted. For code "[1" with argument "z", the fallback is "z" but the row
                ' searched is still Campo='[1'. A missing first table throws here and ends up in
                ' the empty Catch below.
                Dim rows As DataRow() = textData.Tables(0).Select("Campo='" & EscapeValue(text) & "'")

                ' Only the first matching row is used, even if several rows share the code. IsNull
                ' throws when the language column doesn't exist, which also lands in the empty
                ' Catch and returns the fallback.
                If rows.Length > 0 AndAlso rows(0).IsNull(languageColumn) = False Then
                    ' An empty cell counts as no translation, so the fallback is kept instead of
                    ' returning an empty string.
                    If rows(0).Item(languageColumn) <> "" Then
                        ' Worked case: code "a01", arguments ("x","y"), and a cell holding "File
                        ' [1 of [2". The cell replaces the result, and the loop below turns it
                        ' into "File x of y".
                        result = rows(0).Item(languageColumn)

                        ' Placeholders in the translated text are filled in the same descending
                        ' order as in the fallback pass.
                        For index As Integer = args.Length - 1 To 0 Step -1
                            result = result.Replace("[" & (index + 1), args(index))
                        Next
                    End If
                End If
            End If
        Catch
        End Try

        ' Any exception during the lookup is swallowed, so the result is either the filled
        ' translation or the filled code. It is never an exception.
        Return result
    End Function

    ''' <summary>
    ''' Esegue una SELECT
    ''' [sql]=SQL
    ''' Restituisce il risultato
    ''' </summary>
    Private Function ExecuteQuery(sql As String, ByRef errorMessage As String) As DataSet
        ' On failure the result stays Nothing if the error happened before the DataSet was
        ' created, for example when OpenConnection throws. If Fill fails partway, the result is an
        ' empty or partly filled DataSet. Callers must check errorMessage as well as the return
        ' value.
        Dim result As DataSet = Nothing
        Dim adapter As OdbcDataAdapter = Nothing
        Dim command As OdbcCommand = Nothing
        Dim connection As OdbcConnection = Nothing

        Try
            ' OpenConnection returns an already open connection, and this method takes ownership
            ' of it and closes it in Finally.
            connection = OpenConnection()
            command = New OdbcCommand(sql, connection)
            adapter = New OdbcDataAdapter(command)
            result = New DataSet
            ' Fill runs the SQL text exactly as given; this method adds no parameters or escaping.
            adapter.Fill(result)
        Catch ex As Exception
            ' errorMessage is written only on failure. On success it keeps whatever the caller
            ' passed in.
            errorMessage = ex.Message
        Finally
            If command Is Nothing = False Then
                command.Dispose()
                command = Nothing
            End If
            If adapter Is Nothing = False Then
                adapter.Dispose()
                adapter = Nothing
            End If
            ' The connection is checked for Nothing because OpenConnection may throw before
            ' anything is assigned. Closing here means the returned DataSet holds data that no
            ' longer depends on the connection.
            If connection Is Nothing = False Then
                connection.Close()
                connection.Dispose()
                connection = Nothing
            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Esegue una Query
    ''' [sql]=Query
    ''' [errorMessage]=Se viene restituito un errore, restituisce il Messaggio di Eccezione
    ''' Ritorna il numero di Linee Modificate
    ''' </summary>
    Private Function RunNonQuery(sql As String, Optional ByRef errorMessage As String = "") As Integer
        ' The result is the count from ExecuteNonQuery on success and -1 on any exception. The
        ' error text goes into errorMessage, which defaults to empty when the caller omits it.
        Dim affectedRows As Integer
        Dim command As OdbcCommand = Nothing
        ' Nothing in this method changes this flag, so it stays True and the Finally block closes
        ' and disposes any connection that was opened.
        Dim closeConnection As Boolean = True
        Dim connection As OdbcConnection = Nothing

        Try
            connection = OpenConnection()
            command = New OdbcCommand(sql, connection)
            ' The statement runs on the connection OpenConnection has just opened, so it has no
            ' link to any transaction or connection held elsewhere.
            affectedRows = command.ExecuteNonQuery
        Catch ex As Exception
            errorMessage = ex.Message
            ' -1 lets callers tell a failure apart from a statement that changed zero rows.
            affectedRows = -1
        Finally
            If command Is Nothing = False Then
                command.Dispose()
                command = Nothing
            End If
            If closeConnection AndAlso connection Is Nothing = False Then
                connection.Close()
                connection.Dispose()
                connection = Nothing
            End If
        End Try

        Return affectedRows
    End Function

    ''' <summary>
    ''' Apre e restituisce una Connessione al DB
    ''' </summary>
    Private Function OpenConnection() As OdbcConnection
        ' Builds the database path, clears the file's attributes, then opens an ODBC connection on
        ' it. The open connection goes to the caller, which must close and dispose it, as both
        ' callers in this module do in Finally.
        Dim databasePath As String = String.Empty

        databasePath = ""
        ' The path is made by joining databasePath with a fixed file name.
        databasePath = My.Computer.FileSystem.CombinePath(databasePath, "ArxivarSRV.mdb")
        ' Setting the attributes to Normal clears flags such as read-only before the driver opens
        ' the file, so that write statements sent through RunNonQuery aren't refused for that
        ' reason. A missing file throws here, before any connection object exists.
        IO.File.SetAttributes(databasePath, IO.FileAttributes.Normal)

        ' The path is joined straight into the DBQ part of the driver connection string.
        Dim connectionString As String = "DRIVER={Microsoft Access Driver (*.mdb)};DBQ=" & databasePath
        Dim connection As New OdbcConnection(connectionString)

        ' Open throws if the driver or file can't be used. The exception goes up to ExecuteQuery
        ' or RunNonQuery, which turn it into errorMessage.
        connection.Open()
        Return connection
    End Function

End Module
