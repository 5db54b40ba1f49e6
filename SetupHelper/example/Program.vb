' Example of SetupHelper: finds an old (1.4.27) installation of CyroTix in a folder and moves
' its files into the new DB, Setting and History folders with CUtils, as the setup does. CUtils
' writes its log into the TEMP folder, so TEMP must be set.
' Start: SetupHelperExample.exe <old installation folder> <new folder>
Module Program
    Function Main(ByVal args() As String) As Integer
        Dim objUtils As New SetupHelper.CUtils()
        Console.WriteLine("Old installation in " & args(0) & ": " & objUtils.Version_1_4_27_Exist("CyroTix", args(0)))
        Dim boolMoved As Boolean = objUtils.MoveFilesToNewFolders("CyroTix", objUtils.GetOldVersionLocation("CyroTix", args(0)), args(1))
        Console.WriteLine("Moved: " & boolMoved)
        For Each strFile As String In Directory.GetFiles(args(1), "*", SearchOption.AllDirectories)
            Console.WriteLine("  " & strFile)
        Next
        Return If(boolMoved, 0, 1)
    End Function
End Module
