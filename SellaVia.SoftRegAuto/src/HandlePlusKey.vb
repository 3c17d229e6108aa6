' Manages a list of product ids stored inside a UserData record, where each id is three characters
' cut from a request key. The constructor binds the instance to the caller's UserData.PlusKeyID
' list. HasKey queries that list, while AddKey and RemoveKey change it and then serialize the
' whole UserData to the UserReg.dat path.
Option Strict On
Option Infer Off
Option Explicit On

Imports System.Collections.Generic
Imports SellaVia.SoftReg

Public Class HandlePlusKey
    Implements IHandlePlusKey

#Region "Variables"
    Private _DataOk As Boolean
    Private _FileName_UserRegData As String
    Private _IDList As New List(Of String)

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Does nothing when the key is empty or UserData is Nothing, which leaves DataOk False and the
    ''' list empty and unbound to any UserData.
    ''' </summary>
    Public Sub New(UserData_ As UserData, RequestKey_ As String, Optional FileName_UserRegData_ As String = "")
        If Not String.IsNullOrEmpty(RequestKey_) AndAlso UserData_ IsNot Nothing Then
            Me.UserData = UserData_

            'Read Data
            If ValidatingRegEx.TestRequestKey(RequestKey_) Then
                ' Keeps the characters at index 10 to 12. For a key whose eleventh to thirteenth
                ' characters are "ABC", ProgramId becomes "ABC". This is skipped when
                ' TestRequestKey fails, so ProgramId stays Nothing.
                ProgramId = RequestKey_.Substring(10, 3)
                _DataOk = True
            End If

            If Me.UserData.PlusKeyID Is Nothing Then Me.UserData.PlusKeyID = New List(Of String)
            ' Shares the caller's list instead of copying it, so AddKey and RemoveKey change
            ' UserData.PlusKeyID directly.
            _IDList = Me.UserData.PlusKeyID

            _FileName_UserRegData = FileName_UserRegData_

        Else
            Exit Sub
        End If
    End Sub
#End Region

#Region "Property"
    Public ReadOnly Property DataOk As Boolean Implements IHandlePlusKey.DataOk
        Get
            Return _DataOk
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Checks whether the list contains the PlusKey.
    ''' </summary>
    ''' <returns>False ... the list do not contains the PlusKey
    ''' True... the list do contains the PlusKey</returns>
    Public Function HasKey() As Boolean Implements IHandlePlusKey.HasKey
        If _IDList.Contains(ProgramId) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Add PlusKey to the list.
    ''' </summary>
    Public Sub AddKey() Implements IHandlePlusKey.AddKey
        ' There is no duplicate check: adding twice stores the id twice, and RemoveKey then
        ' removes only one occurrence.
        IDList.Add(ProgramId)
        ExecuteWrite()
    End Sub

    ''' <summary>
    ''' Removes PlusKey from list.
    ''' </summary>
    Public Sub RemoveKey() Implements IHandlePlusKey.RemoveKey
        If IDList.Contains(ProgramId) Then
            IDList.Remove(ProgramId)
            ExecuteWrite()
        End If
    End Sub

    ''' <summary>
    ''' Write data list to userReg.dat file
    ''' </summary>
    Private Sub ExecuteWrite()
        UserData.PlusKeyID = IDList

        ' The path comes from HandleUserData and is rebuilt on each write. No logger is passed, so
        ' failures here are not logged.
        Dim _FilenameUserReg As String = HandleUserData.GetFileName_UserReg_Dat
        HandleUserData.XMLSerialize(UserData, _FilenameUserReg)

    End Sub

#End Region

#Region "PlusKey"

#Region "Properties"

    Private ReadOnly Property IDList As List(Of String)
        Get
            Return _IDList
        End Get
    End Property

    Private Property ProgramId As String

    Private Property UserData As UserData

#End Region
#End Region

End Class
