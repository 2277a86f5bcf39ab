' Checks whether the product's shared data folder contains a BXDATA\SQL subfolder and reports the
' result through ISIDetect. RunDetection asks Information for the shared data location, walks down
' to BXDATA\SQL, and on success sets the detected flag and records that path. RepositoryFolder and
' SetRepositoryManually both work on the first recorded path, so they need a successful
' RunDetection first.
Imports System.IO

Public Class Detector
    Implements ISIDetect

    Private Const PRODUCT_CODE_SI_IXVAFEN As String = "SG300SQL"

    Public ReadOnly Property ProductName As String Implements ISIDetect.ProductName
        Get
            Return "Sage 300"
        End Get
    End Property

    Private Sub GetRepositoryPathFromSAIHelper()
    End Sub

    Private _reposPaths As New List(Of String)()
    Private _detected As Boolean = False
    Public Sub RunDetection() Implements ISIDetect.RunDetection
        ' The flag is reset so a failed rerun reports not detected, but the path list is not
        ' cleared, so each successful rerun appends another copy and RepositoryFolder keeps
        ' returning the first.
        _detected = False
        Dim bridgeInformation = New Information
        Dim reposPath As String = bridgeInformation.GetAccpacSharedDataLocation
        ' Information returns an empty string when the helper cannot be created, which fails this
        ' check and ends detection quietly.
        If Directory.Exists(reposPath) = False Then Exit Sub
        reposPath += "\BXDATA"
        If Directory.Exists(reposPath) = False Then Exit Sub
        If Directory.Exists(reposPath & "\SQL") = False Then Exit Sub
        reposPath += "\SQL"
        _detected = True
        _reposPaths.Add(reposPath)
    End Sub

    Public ReadOnly Property Detected As Boolean Implements ISIDetect.Detected
        Get
            Return _detected
        End Get
    End Property

    Public ReadOnly Property RepositoryFolder As String Implements ISIDetect.RepositoryFolder
        Get
            ' With no recorded path, index 0 throws ArgumentOutOfRangeException.
            Return _reposPaths(0)
        End Get
    End Property

    Public ReadOnly Property ProductId As Integer Implements ISIDetect.ProductId
        Get
            Return 3
        End Get
    End Property

    Public ReadOnly Property RequiresManualRepositoryIdentification As Boolean Implements ISIDetect.RequiresManualRepositoryIdentification
        Get
            Return False
        End Get
    End Property

    Public Sub SetRepositoryManually(Folder As String) Implements ISIDetect.SetRepositoryManually
        ' Replaces the first entry rather than adding one, so it also throws if nothing was
        ' recorded.
        _reposPaths(0) = Folder
    End Sub

    Public ReadOnly Property Code As String Implements ISIDetect.Code
        Get
            Return PRODUCT_CODE_SI_IXVAFEN
        End Get
    End Property
End Class
