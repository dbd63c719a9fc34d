Partial Class AboutBox1

    ''' <summary>
    ''' The window title and version label are format resources filled from assembly values. The
    ''' remaining labels come from the designer resources.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' This runs after InitializeComponent, so it replaces whatever window title the designer
        ' set; the title is the format's only argument.
        Me.Text = String.Format(My.Resources.bqr, AssemblyTitle)
        ' The product name is assigned as is, with no format resource around it.
        ProductNameLabel.Text = AssemblyProduct
        Me.VersionLabel.Text = String.Format(My.Resources.bqt, AssemblyVersion)
    End Sub

#Region "AssemblyInfo"
    ''' <summary>
    ''' Falls back to the assembly file name without extension when the title attribute is missing
    ''' or empty. For example, a CodeBase ending in Tools.dll gives "Tools".
    ''' </summary>
    Public ReadOnly Property AssemblyTitle() As String
        Get
            ' Passing False skips inherited attributes. GetExecutingAssembly is the assembly
            ' holding this code, which is not necessarily the program's entry assembly.
            Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False)
            If attributes.Length > 0 Then
                Dim titleAttribute As System.Reflection.AssemblyTitleAttribute = CType(attributes(0), System.Reflection.AssemblyTitleAttribute)
                ' A title attribute whose Title is empty counts as missing, so control falls
                ' through to the file-name fallback.
                If titleAttribute.Title <> "" Then
                    Return titleAttribute.Title
                End If
            End If
            ' CodeBase is a URI string, but GetFileNameWithoutExtension only takes the text after
            ' the last separator and drops the extension, so the URI form does no harm here.
            Return System.IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
        End Get
    End Property

    Public ReadOnly Property AssemblyVersion() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName.Version.ToString()
        End Get
    End Property

    Public ReadOnly Property AssemblyDescription() As String
        Get
            Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)
            ' Unlike AssemblyTitle, this has no fallback: a missing attribute gives "", and an
            ' empty Description is returned unchanged.
            If attributes.Length = 0 Then Return ""
            Return CType(attributes(0), System.Reflection.AssemblyDescriptionAttribute).Description
        End Get
    End Property

    Public ReadOnly Property AssemblyProduct() As String
        Get
            Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyProductAttribute), False)
            ' Only the first attribute found is read; a missing one gives "".
            If attributes.Length = 0 Then Return ""
            Return CType(attributes(0), System.Reflection.AssemblyProductAttribute).Product
        End Get
    End Property

    Public ReadOnly Property AssemblyCopyright() As String
        Get
            Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyCopyrightAttribute), False)
            If attributes.Length = 0 Then Return ""
            Return CType(attributes(0), System.Reflection.AssemblyCopyrightAttribute).Copyright
        End Get
    End Property

    Public ReadOnly Property AssemblyCompany() As String
        Get
            Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), False)
            ' A missing company attribute gives "".
            If attributes.Length = 0 Then Return ""
            Return CType(attributes(0), System.Reflection.AssemblyCompanyAttribute).Company
        End Get
    End Property
#End Region

End Class
