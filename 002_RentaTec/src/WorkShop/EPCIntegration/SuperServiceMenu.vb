' Four methods start a brand's Superservice Menus program for a registration number. Each one
' creates two folders under its brand root on C: if they are missing. It then writes "REG" and the
' number to Vin\VIN.TXT and starts ism.exe from the brand folder under Program Files, passing the
' brand name. The file is written before the start, so the program finds it when it opens. The
' methods differ only in folder root, program folder and argument.
Namespace WorkShop.EPCIntegration

    Public Class SuperServiceMenu
        ''' <summary>
        ''' Starter KIA eroversikt ved å instruere gitt regnr
        ''' via Superservice Menu's
        ''' </summary>
        ''' <param name="regnr"></param>
        ''' <remarks></remarks>
        Public Shared Sub StartKia(ByVal regnr As String)
            Dim vinDir = "c:\KIAEUR1\DMS\Vin"
            Dim dir = "c:\KIAEUR1\DMS\SSMExport"
            ' vbNewLine is CR+LF. Registration number "AB12345" gives the two lines "REG" and
            ' "AB12345".
            Dim instruction = "REG" & vbNewLine & regnr

            Try
                ' The SSMExport folder is only made sure to exist; nothing here writes to it.
                If (Not System.IO.Directory.Exists(dir)) Then
                    System.IO.Directory.CreateDirectory(dir)
                End If

                If Not System.IO.Directory.Exists(vinDir) Then
                    System.IO.Directory.CreateDirectory(vinDir)
                End If
                ' WriteAllText replaces any earlier VIN.TXT, so only the latest number is kept.
                System.IO.File.WriteAllText(vinDir & "\VIN.TXT", instruction)
                Dim progPath = My.Computer.FileSystem.SpecialDirectories.ProgramFiles
                ' Process.Start returns once the program is launched and does not wait for it to
                ' finish.
                System.Diagnostics.Process.Start(progPath & "\KIA Superservice Menus\ism.exe", "KIA")
            Catch ex As Exception
                ' Every failure gets this same message, whether from the folder, the file or the
                ' start. The original exception is not attached.
                Throw New Exception("Kunne ikke finne KIA Superservice Menus på dette systemet. Regnr " & regnr)
            End Try
        End Sub
        ''' <summary>
        ''' Starter Daihatsu eroversikt ved å instruere gitt regnr
        ''' via Superservice Menu's
        ''' </summary>
        ''' <param name="regnr"></param>
        ''' <remarks></remarks>
        Public Shared Sub StartDaihatsu(ByVal regnr As String)
            ' This works the same as StartKia, with the DAIHEUR1 root, the DAIHATSU program folder
            ' and the argument "DAIHATSU".
            Dim vinDir = "c:\DAIHEUR1\DMS\Vin"
            Dim dir = "c:\DAIHEUR1\DMS\SSMExport"
            Dim instruction = "REG" & vbNewLine & regnr

            Try
                If (Not System.IO.Directory.Exists(dir)) Then
                    System.IO.Directory.CreateDirectory(dir)
                End If

                If Not System.IO.Directory.Exists(vinDir) Then
                    System.IO.Directory.CreateDirectory(vinDir)
                End If
                System.IO.File.WriteAllText(vinDir & "\VIN.TXT", instruction)
                Dim progPath = My.Computer.FileSystem.SpecialDirectories.ProgramFiles
                System.Diagnostics.Process.Start(progPath & "\DAIHATSU Superservice Menus\ism.exe", "DAIHATSU")
            Catch ex As Exception
                Throw New Exception("Kunne ikke finne DAIHATSU Superservice Menus på dette systemet. Regnr " & regnr)
            End Try
        End Sub

        ''' <summary>
        ''' Starter Hyundai eroversikt ved å instruere gitt regnr
        ''' via Superservice Menu's
        ''' </summary>
        ''' <param name="regnr"></param>
        ''' <remarks></remarks>
        Public Shared Sub StartHyundai(ByVal regnr As String)
            ' This works the same as StartKia, with the HYUNEUR1 root, the HYUNDAI program folder
            ' and the argument "HYUNDAI".
            Dim vinDir = "c:\HYUNEUR1\DMS\Vin"
            Dim dir = "c:\HYUNEUR1\DMS\SSMExport"
            Dim instruction = "REG" & vbNewLine & regnr

            Try
                If (Not System.IO.Directory.Exists(dir)) Then
                    System.IO.Directory.CreateDirectory(dir)
                End If

                If Not System.IO.Directory.Exists(vinDir) Then
                    System.IO.Directory.CreateDirectory(vinDir)
                End If
                System.IO.File.WriteAllText(vinDir & "\VIN.TXT", instruction)
                Dim progPath = My.Computer.FileSystem.SpecialDirectories.ProgramFiles
                System.Diagnostics.Process.Start(progPath & "\HYUNDAI Superservice Menus\ism.exe", "HYUNDAI")

            Catch ex As Exception
                Throw New Exception("Kunne ikke finne Hyundai Superservice Menus på dette systemet. Regnr " & regnr)
            End Try
        End Sub
        ''' <summary>
        ''' Starter Subaru eroversikt ved å instruere gitt regnr
        ''' via Superservice Menu's
        ''' </summary>
        ''' <param name="regnr"></param>
        ''' <remarks></remarks>
        Public Shared Sub StartSubaru(ByVal regnr As String)
            ' This works the same as StartKia, with the SUBAEUR1 root, the SUBARU program folder
            ' and the argument "SUBARU".
            Dim vinDir = "c:\SUBAEUR1\DMS\Vin"
            Dim dir = "c:\SUBAEUR1\DMS\SSMExport"
            Dim instruction = "REG" & vbNewLine & regnr

            Try
                If (Not System.IO.Directory.Exists(dir)) Then
                    System.IO.Directory.CreateDirectory(dir)
                End If

                If Not System.IO.Directory.Exists(vinDir) Then
                    System.IO.Directory.CreateDirectory(vinDir)
                End If
                System.IO.File.WriteAllText(vinDir & "\VIN.TXT", instruction)
                Dim progPath = My.Computer.FileSystem.SpecialDirectories.ProgramFiles
                System.Diagnostics.Process.Start(progPath & "\SUBARU Superservice Menus\ism.exe", "SUBARU")
            Catch ex As Exception
                Throw New Exception("Kunne ikke finne Subaru Superservice Menus på dette systemet. Regnr " & regnr)
            End Try
        End Sub
    End Class


End Namespace
