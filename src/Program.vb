Module Program

    ''' <summary>
    ''' Runs the form whose class name is the first argument (Form1 when there is none) and saves
    ''' My.Settings once it closes.
    ''' </summary>
    <STAThread()>
    Sub Main(ByVal args As String())
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Dim formName As String = If(args.Length > 0, args(0), "Form1")
        Application.Run(CType(Activator.CreateInstance(Type.GetType("MercuryAPITest." & formName, True, True)), Form))
        ' Mono saves a setting that was never assigned as an empty value, which would replace a
        ' default such as TrackingDbServer's; assigning each one to itself saves its real value.
        For Each setting As System.Configuration.SettingsProperty In My.Settings.Properties
            My.Settings(setting.Name) = My.Settings(setting.Name)
        Next
        My.Settings.Save()
    End Sub

End Module
