' Presents a PC-DMIS basic scan command as a tree-view node whose children are its scan hits. The
' constructor reuses the scan wrapper cached on the command wrapper, or creates one from the
' command's Uid and caches it there. It then loads every hit as a ViewModel_ScanHit child,
' reporting progress through an optional BackgroundWorker. Summary properties fall back to 0 or an
' empty string when no wrapper is present.
Imports System.ComponentModel

Imports System.Windows

Namespace ViewModel_TreeView
Public Class ViewModel_PCDBasicScan
    Inherits ViewModel_PCDIsFeature

    Private ReadOnly i_AsyncWorker As BackgroundWorker
    Private _WBasicScan As Common.PCDWrapper.ClsBasicScanWrapper

    ''' <summary>
    ''' The parameterless constructor leaves every field Nothing, so the properties return their
    ''' defaults and no hits are loaded.
    ''' </summary>
    Sub New()
    End Sub

    Public Sub New(_wPCDCmd As PCDWrapper.ClsCommandWrapper, parent As ViewModel_TreeView_Base, _AsyncWorker As BackgroundWorker)
        MyBase.New(_wPCDCmd, parent)

        Dim sFCT As String = String.Format("{0} - Sub New()", NameOf(ViewModel_PCDBasicScan))

        Try
            i_AsyncWorker = _AsyncWorker

            If _wPCDCmd.WBasicScan Is Nothing Then
                ' Storing the new wrapper back on the command wrapper lets later view models for
                ' this command reuse it.
                _wPCDCmd.WBasicScan = New PCDWrapper.ClsBasicScanWrapper(_wPCDCmd.Uid)
            End If

            _WBasicScan = _wPCDCmd.WBasicScan

            ' This must run after _WBasicScan is set. Otherwise LoadHits exits immediately and no
            ' children are added.
            LoadHits()
        Catch ex As Exception
            MessageBox.Show(ex.Message, sFCT, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public ReadOnly Property WBasicScan As PCDWrapper.ClsBasicScanWrapper
        Get
            Return _WBasicScan
        End Get
    End Property

    Public ReadOnly Property NumHits As Integer
        Get
            If _WBasicScan Is Nothing Then
                Return 0
            End If
            Return _WBasicScan.NumHits
        End Get
    End Property

    Public ReadOnly Property Method As String
        Get
            If _WBasicScan Is Nothing Then
                Return String.Empty
            End If
            Return _WBasicScan.Method.ToString
        End Get
    End Property

    Public ReadOnly Property HitType As String
        Get
            If _WBasicScan Is Nothing Then
                Return String.Empty
            End If
            Return _WBasicScan.HitType.ToString
        End Get
    End Property

    Private Sub LoadHits()
        Dim sFCT As String = $"{NameOf(ViewModel_PCDBasicScan)} - {NameOf(LoadHits)}"
        Dim aHits As List(Of PCDWrapper.ClsBasicScanWrapper.ScanHit)

        Try
            If _WBasicScan Is Nothing Then Exit Sub

            aHits = _WBasicScan.GetAllHits(PCDLRN.FDATA_DATASET.PRPRLTV_DATA, PCDLRN.FDATA_COORDSYS.CARTESIAN_RAWD, "")

            ' A Nothing result leaves Children unchanged.
            If aHits Is Nothing Then Exit Sub

            For Each aHit In aHits
                If i_AsyncWorker IsNot Nothing Then
                    ' The hit's Index is passed as the progress percentage. If the worker does not
                    ' have WorkerReportsProgress enabled, ReportProgress throws, which stops the
                    ' loop but keeps the children already added.
                    i_AsyncWorker.ReportProgress(aHit.Index)
                End If

                ' Each hit node shares this node's StatusbarInfo.
                Dim vmScanHit As New ViewModel_ScanHit(aHit, Me) With {.StatusbarInfo = StatusbarInfo}
                Children.Add(vmScanHit)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, sFCT, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
End Class
End Namespace
