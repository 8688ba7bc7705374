' Runs one complete Kartei setup against a throwaway GIS workspace and then tears it down. It
' builds three one-row native tables in temp files and selects from the first. It also creates a
' DummyGcf and passes both to a KarteiBL. A hidden KarteiDlg is initialized over that KarteiBL and
' disposed at once. Cleanup closes the tables and deletes their files and the Gcf file. As a
' BackgroundWorker, failures land in the DoWork result; when called through Start they are
' discarded.
Imports System.ComponentModel
Imports CynoDor.Gis
Imports CynoDor.Developer
Imports CynoDor.Developer.Win.Dialogs
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.ManagementData.Applications
Imports CynoDor.Shared
Imports CynoDor.Contracts.Gis
Imports CynoDor.Shared.Error

Public Class DeveloperKarteiAccelerator
    Inherits BackgroundWorker

    Public Sub Start()
        ' Runs the work synchronously on the caller's thread with no event args, so no exception
        ' can be reported back.
        Me.DoWorking(Nothing, Nothing)
    End Sub

    Protected Sub DoWorking(sender As Object, e As DoWorkEventArgs) Handles MyBase.DoWork
        Try
            Dim gisMain As MainGis = Nothing
            Dim dummy As DummyGcf = Nothing

            Dim filenameTmp As String = System.IO.Path.GetTempFileName
            ' Keeps the unique temp name but swaps the extension, e.g. "tmp1A2B.tmp" becomes
            ' "tmp1A2B.tab". The matching "tmp1A2B.dat" path is derived so cleanup can delete both
            ' files.
            filenameTmp = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filenameTmp), System.IO.Path.GetFileNameWithoutExtension(filenameTmp) + ".tab")
            Dim filedataTmp As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filenameTmp), System.IO.Path.GetFileNameWithoutExtension(filenameTmp) + ".dat")
            Dim filenameTmp2 As String = System.IO.Path.GetTempFileName
            filenameTmp2 = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filenameTmp2), System.IO.Path.GetFileNameWithoutExtension(filenameTmp2) + ".tab")
            Dim filedataTmp2 As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filenameTmp2), System.IO.Path.GetFileNameWithoutExtension(filenameTmp2) + ".dat")
            Dim filenameTmp3 As String = System.IO.Path.GetTempFileName
            filenameTmp3 = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filenameTmp3), System.IO.Path.GetFileNameWithoutExtension(filenameTmp3) + ".tab")
            Dim filedataTmp3 As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filenameTmp3), System.IO.Path.GetFileNameWithoutExtension(filenameTmp3) + ".dat")

            Try
                gisMain = New MainGis(New CynoDor.Gis.MapInfo.Data, New CynoDor.Gis.MapInfo.Application)
                ' Closes any table already open under this name before creating it in the temp
                ' file, so repeated runs do not collide.
                gisMain.GisApplication.Execute(String.Format("Close Table {0} Interactive Create Table {0} (ID Float, Wert Integer) file {1} TYPE NATIVE", gisMain.GisApplication.HandleQuotes("StartNET1"), gisMain.GisApplication.HandleQuotes(filenameTmp)), True)
                ' Inserts one row and commits, so the table's files hold data before anything
                ' reads them.
                gisMain.GisApplication.Execute(String.Format("INSERT INTO {0} (ID, Wert) VALUES (1, 1) Commit Table {0}", "StartNET1"), True)

                gisMain.GisApplication.Execute(String.Format("Close Table {0} Interactive Create Table {0} (ID Float) file {1} TYPE NATIVE", gisMain.GisApplication.HandleQuotes("StartNET2"), gisMain.GisApplication.HandleQuotes(filenameTmp2)), True)
                gisMain.GisApplication.Execute(String.Format("INSERT INTO {0} (ID) VALUES (1) Commit Table {0}", "StartNET2"), True)

                gisMain.GisApplication.Execute(String.Format("Close Table {0} Interactive Create Table {0} (ID Float) file {1} TYPE NATIVE", gisMain.GisApplication.HandleQuotes("StartNET3"), gisMain.GisApplication.HandleQuotes(filenameTmp3)), True)
                gisMain.GisApplication.Execute(String.Format("INSERT INTO {0} (ID) VALUES (1) Commit Table {0}", "StartNET3"), True)
                gisMain.GisApplication.Execute(String.Format("SELECT * FROM {0}", _
                                                         "StartNET1"), True)
                dummy = New DummyGcf
                Dim gcfData As Gcf = dummy.Gcf
                Dim appInfo = ApplicationInfoWin.GetInfoWin
                Dim kartei = New KarteiBL(True)
                Try
                    ' InfoException is ignored, so the dialog is still built even when Init
                    ' reports information.
                    kartei.Init(gcfData, gisMain, 0)
                Catch ex As InfoException
                End Try
                Dim frm = New KarteiDlg(kartei)
                ' The dialog is kept invisible, only InitDlg is run, and it is disposed straight
                ' away.
                frm.Visible = False
                frm.InitDlg()
                frm.Dispose()
                frm = Nothing
            Catch ex As System.Exception
                ' e is Nothing on the Start path, so the exception is dropped there.
                If e IsNot Nothing Then
                    e.Result = ex
                End If
            Finally
                'remove file
                If gisMain IsNot Nothing Then
                    ' gisMain stays Nothing if the MainGis constructor threw. The tables are
                    ' closed before their files are deleted below.
                    gisMain.GisApplication.Execute(String.Format("Close Table {0}", "StartNET1"), True)
                    gisMain.GisApplication.Execute(String.Format("Close Table {0}", "StartNET2"), True)
                    gisMain.GisApplication.Execute(String.Format("Close Table {0}", "StartNET3"), True)
                End If
                ' File.Delete does not throw for a missing file, so this works even if table
                ' creation never happened.
                IO.File.Delete(filenameTmp)
                IO.File.Delete(filedataTmp)
                IO.File.Delete(filenameTmp2)
                IO.File.Delete(filedataTmp2)
                IO.File.Delete(filenameTmp3)
                IO.File.Delete(filedataTmp3)
                If dummy IsNot Nothing Then
                    ' Removes the Gcf file the DummyGcf reports through GcfPath.
                    System.IO.File.Delete(dummy.GcfPath)
                End If
            End Try
        Catch ex As Exception
            ' Catches failures from the temp path setup or from the cleanup itself.
            If e IsNot Nothing Then
                e.Result = ex
            End If
        End Try
    End Sub

End Class
