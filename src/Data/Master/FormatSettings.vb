' Holds settings for writing log output to a text file and for choosing database targets. These
' are a file name, prefix and extension, a field separator, nine name and format strings,
' directory and break text values, and three database status flags. Every property is a plain
' get/set pair, so the object is a container that other code fills and reads. Nothing here builds
' a file name, applies a format or checks which database flag is set.
Namespace Data.Master
    Public Class FormatSettings
        ''' <summary>
        ''' UploadlogToTxtFile defaults to False, so a new instance has the text-file option off
        ''' until a caller sets it.
        ''' </summary>
        Private M_UploadlogToTxtFile As Boolean

        ''' <summary>
        ''' FileName, PrefixFileName and FileExtension are stored separately and never joined here.
        ''' A caller combining a prefix "log_", a name "0001" and an extension ".txt" gets
        ''' "log_0001.txt" only if it does the concatenation itself, including deciding where any
        ''' dot comes from.
        ''' </summary>
        Private M_FileName As String
        Private M_PrefixFileName As String
        Private M_FileExtension As String
        ''' <summary>
        ''' FieldSeperator is a string, so it may be several characters long, empty or Nothing. This
        ''' class does not check its length, and a caller splitting or joining fields must cope with
        ''' each case.
        ''' </summary>
        Private M_FieldSeperator As String
        ''' <summary>
        ''' The names and formats are separate strings numbered 1 to 9. No member links a name to
        ''' the format with the same number, so any such pairing lives in the calling code, and any
        ''' of the eighteen may be left unset.
        ''' </summary>
        Private M_Field_1_Name As String
        Private M_Field_2_Name As String
        Private M_Field_3_Name As String
        Private M_Field_4_Name As String
        Private M_Field_5_Name As String
        Private M_Field_6_Name As String
        Private M_Field_7_Name As String
        Private M_Field_8_Name As String
        Private M_Field_9_Name As String
        Private M_Field_1_Format As String
        Private M_Field_2_Format As String
        Private M_Field_3_Format As String
        Private M_Field_4_Format As String
        ''' <summary>
        ''' Fields 5 to 9 are spelled with a lower-case "format". Visual Basic ignores case in
        ''' names, so this has no effect on how Field_5_Format to Field_9_Format read or write them.
        ''' </summary>
        Private M_Field_5_format As String
        Private M_Field_6_format As String
        Private M_Field_7_format As String
        Private M_Field_8_format As String
        Private M_Field_9_format As String
        ''' <summary>
        ''' These directory-related values and the two break values are plain strings with no
        ''' validation. A directory path is neither checked for existence nor normalised here, and
        ''' an unset one is Nothing.
        ''' </summary>
        Private M_Out_Dir_lbl_Name As String
        Private M_Out_Dir_txtBox_name As String
        Private M_Out_Dir_txtbox_Value As String
        Private M_In_Dir_txtbox_Value As String
        Private M_BreakIn_txtbx_value As String
        Private M_BreakOut_txtbx_value As String

        'SQL Setting fields

        Private M_SqlStatus As Boolean
        ''' <summary>
        ''' The three database flags are independent Booleans that all start False. Nothing prevents
        ''' more than one from being True, so any rule about which target is used lives in the
        ''' calling code.
        ''' </summary>
        Private M_MSAccessStatus As Boolean
        Private M_OracleStatus As Boolean

        Public Property SqlStatus() As Boolean
            Get
                Return M_SqlStatus
            End Get
            Set(ByVal value As Boolean)
                M_SqlStatus = value
            End Set
        End Property
        Public Property MSAccessStatus() As Boolean
            Get
                Return M_MSAccessStatus
            End Get
            Set(ByVal value As Boolean)
                M_MSAccessStatus = value
            End Set
        End Property
        Public Property UploadlogToTxtFile() As Boolean
            Get
                Return M_UploadlogToTxtFile
            End Get
            Set(ByVal value As Boolean)
                M_UploadlogToTxtFile = value
            End Set
        End Property
        Public Property OracleStatus() As Boolean
            Get
                Return M_OracleStatus
            End Get
            Set(ByVal value As Boolean)
                M_OracleStatus = value
            End Set
        End Property


        ''' <summary>
        ''' Every string setting starts as Nothing rather than an empty string, so code that
        ''' concatenates, trims or measures these values must handle the unset case.
        ''' </summary>
        Public Property FileName() As String
            Get
                Return M_FileName
            End Get
            Set(ByVal value As String)
                M_FileName = value
            End Set
        End Property
        Public Property PrefixFileName() As String
            Get
                Return M_PrefixFileName
            End Get
            Set(ByVal value As String)
                M_PrefixFileName = value
            End Set
        End Property
        Public Property FileExtenstion() As String
            Get
                Return M_FileExtension
            End Get
            Set(ByVal value As String)
                M_FileExtension = value
            End Set
        End Property
        ''' <summary>
        ''' The separator is stored exactly as given. A tab or a multi-character value such as "||"
        ''' is not escaped or converted here.
        ''' </summary>
        Public Property FieldSeperator() As String
            Get
                Return M_FieldSeperator
            End Get
            Set(ByVal value As String)
                M_FieldSeperator = value
            End Set
        End Property


        ''' <summary>
        ''' Each Field_n_Name accepts any text, including Nothing and duplicates of another field's
        ''' name. None of the nine is required, and none is compared with the others.
        ''' </summary>
        Public Property Field_1_Name() As String
            Get
                Return M_Field_1_Name
            End Get
            Set(ByVal value As String)
                M_Field_1_Name = value
            End Set
        End Property
        Public Property Field_2_Name() As String
            Get
                Return M_Field_2_Name
            End Get
            Set(ByVal value As String)
                M_Field_2_Name = value
            End Set
        End Property
        Public Property Field_3_Name() As String
            Get
                Return M_Field_3_Name
            End Get
            Set(ByVal value As String)
                M_Field_3_Name = value
            End Set
        End Property
        Public Property Field_4_Name() As String
            Get
                Return M_Field_4_Name
            End Get
            Set(ByVal value As String)
                M_Field_4_Name = value
            End Set
        End Property
        Public Property Field_5_Name() As String
            Get
                Return M_Field_5_Name
            End Get
            Set(ByVal value As String)
                M_Field_5_Name = value
            End Set
        End Property
        Public Property Field_6_Name() As String
            Get
                Return M_Field_6_Name
            End Get
            Set(ByVal value As String)
                M_Field_6_Name = value
            End Set
        End Property
        Public Property Field_7_Name() As String
            Get
                Return M_Field_7_Name
            End Get
            Set(ByVal value As String)
                M_Field_7_Name = value
            End Set
        End Property
        Public Property Field_8_Name() As String
            Get
                Return M_Field_8_Name
            End Get
            Set(ByVal value As String)
                M_Field_8_Name = value
            End Set
        End Property
        Public Property Field_9_Name() As String
            Get
                Return M_Field_9_Name
            End Get
            Set(ByVal value As String)
                M_Field_9_Name = value
            End Set
        End Property

        ''' <summary>
        ''' Each format is stored as text only. No format is applied or parsed in this class, so an
        ''' invalid pattern is kept until the code that uses it tries to apply it.
        ''' </summary>
        Public Property Field_1_Format() As String
            Get
                Return M_Field_1_Format
            End Get
            Set(ByVal value As String)
                M_Field_1_Format = value
            End Set
        End Property
        Public Property Field_2_Format() As String
            Get
                Return M_Field_2_Format
            End Get
            Set(ByVal value As String)
                M_Field_2_Format = value
            End Set
        End Property
        Public Property Field_3_Format() As String
            Get
                Return M_Field_3_Format
            End Get
            Set(ByVal value As String)
                M_Field_3_Format = value
            End Set
        End Property
        Public Property Field_4_Format() As String
            Get
                Return M_Field_4_Format
            End Get
            Set(ByVal value As String)
                M_Field_4_Format = value
            End Set
        End Property
        Public Property Field_5_Format() As String
            Get
                Return M_Field_5_format
            End Get
            Set(ByVal value As String)
                M_Field_5_format = value
            End Set
        End Property
        Public Property Field_6_Format() As String
            Get
                Return M_Field_6_format
            End Get
            Set(ByVal value As String)
                M_Field_6_format = value
            End Set
        End Property
        Public Property Field_7_Format() As String
            Get
                Return M_Field_7_format
            End Get
            Set(ByVal value As String)
                M_Field_7_format = value
            End Set
        End Property
        Public Property Field_8_Format() As String
            Get
                Return M_Field_8_format
            End Get
            Set(ByVal value As String)
                M_Field_8_format = value
            End Set
        End Property
        Public Property Field_9_Format() As String
            Get
                Return M_Field_9_format
            End Get
            Set(ByVal value As String)
                M_Field_9_format = value
            End Set
        End Property
        Public Property Out_Dir_lbl_Name() As String
            Get
                Return M_Out_Dir_lbl_Name
            End Get
            Set(ByVal value As String)
                M_Out_Dir_lbl_Name = value
            End Set
        End Property
        Public Property Out_Dir_txtBox_name() As String
            Get
                Return M_Out_Dir_txtBox_name
            End Get
            Set(ByVal value As String)
                M_Out_Dir_txtBox_name = value
            End Set
        End Property
        ''' <summary>
        ''' The output and input directory values are separate strings, so the same path may be set
        ''' for both. Nothing here compares them.
        ''' </summary>
        Public Property Out_Dir_txtbox_Value() As String
            Get
                Return M_Out_Dir_txtbox_Value
            End Get
            Set(ByVal value As String)
                M_Out_Dir_txtbox_Value = value
            End Set
        End Property
        Public Property In_Dir_txtbox_Value() As String
            Get
                Return M_In_Dir_txtbox_Value
            End Get
            Set(ByVal value As String)
                M_In_Dir_txtbox_Value = value
            End Set
        End Property

        ''' <summary>
        ''' The BreakIn and BreakOut values are separate strings. Nothing here compares them with
        ''' each other or relates them to the directory values.
        ''' </summary>
        Public Property BreakIn_txtbx_value() As String
            Get
                Return M_BreakIn_txtbx_value
            End Get
            Set(ByVal value As String)
                M_BreakIn_txtbx_value = value
            End Set
        End Property
        Public Property BreakOut_txtbx_value() As String
            Get
                Return M_BreakOut_txtbx_value
            End Get
            Set(ByVal value As String)
                M_BreakOut_txtbx_value = value
            End Set
        End Property

    End Class
End Namespace
