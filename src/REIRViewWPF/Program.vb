Imports System.Windows
Imports System.Windows.Markup
Imports REIRView.WPF.ViewModels

''' <summary>
''' Starts the program: loads the main window from its embedded XAML, binds it to the main window's
''' view model and runs the application with it.
''' </summary>
Module Program

    <STAThread()>
    Sub Main()
        Using xaml = GetType(Program).Assembly.GetManifestResourceStream("MainWindow.xaml")
            Dim window As Window = CType(XamlReader.Load(xaml), Window)
            window.DataContext = MainWindowVM.Create()
            Call New Application().Run(window)
        End Using
    End Sub
End Module
