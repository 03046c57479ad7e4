''' <summary>
''' Loads a text file line by line into memory and then serves the lines through a cursor that
''' starts before the first line. GetRecord moves the cursor forward and returns that line. IsEOF
''' reports when the cursor sits on the last line. Peek and NextRecord look one line ahead without
''' moving the cursor, and Index lets callers move it. Callers check IsEOF before each GetRecord,
''' because reading past the last line throws.
''' </summary>
Public Class CFileRecords

#Region "Member variables"

    Private m_records As New List(Of String)

    ''' <summary>
    ''' A value of -1 means no record has been consumed yet; GetRecord increments before reading, so
    ''' its first call returns record 0.
    ''' </summary>
    Private m_curIndex As Integer = -1

#End Region

    Public Sub ReadFileRecords(ByVal fileName As String)
        m_records.Clear()
        ' The reader is opened before the Try, so an exception from opening the file reaches the
        ' caller and the list stays cleared.
        Dim sr As New System.IO.StreamReader(fileName)
        Try
            ' Read the records and store them:
            Do While Not sr.EndOfStream
                m_records.Add(sr.ReadLine)
            Loop
            ' Set index to default value:
            m_curIndex = -1
        Catch ex As Exception
            ' Do nothing yet
        Finally
            sr.Close()
        End Try
    End Sub

    Public ReadOnly Property Records() As List(Of String)
        Get
            Return m_records
        End Get
    End Property

    Public ReadOnly Property GetRecord() As String
        Get
            ' Reading this property consumes a record. When the cursor is already on the last
            ' record, the next read throws an out-of-range exception.
            m_curIndex += 1
            Return m_records.Item(m_curIndex)
        End Get
    End Property

    Public Function IsEOF() As Boolean
        ' This is also true for an empty list, since -1 >= -1, and true before the first read of a
        ' one-line file.
        Return (m_curIndex >= (m_records.Count - 1))
    End Function

    Public Property Index() As Integer
        Get
            Return m_curIndex
        End Get
        Set(ByVal value As Integer)

            ' Only positions of existing records are accepted, so the starting value -1 cannot be
            ' set again through this setter.
            If value >= 0 AndAlso value <= m_records.Count - 1 Then
                m_curIndex = value
            Else
                Throw New Exception("CFileRecords.Index error: index " & value & " is out of bounds.")
            End If
        End Set
    End Property


    Public ReadOnly Property Peek() As Integer
        Get
            If Not IsEOF() Then
                ' This gives the character code of the next line's first character without
                ' advancing. For example, a next line "*abc" returns 42, while an empty next line
                ' or the end of the records returns -1.
                Dim Ch As String = Mid(m_records.Item(m_curIndex + 1), 1, 1)
                If Ch <> "" Then
                    Return Asc(Ch)
                Else
                    Return -1
                End If
            Else
                Return -1
            End If
        End Get
    End Property

    Public ReadOnly Property CurrentRecord() As String
        Get
            ' This throws while the cursor is still at -1, before the first GetRecord.
            Return m_records.Item(m_curIndex)
        End Get
    End Property

    Public ReadOnly Property NextRecord() As String
        Get
            ' At the last record this returns Nothing instead of throwing, unlike CurrentRecord.
            If m_curIndex < (m_records.Count - 1) Then
                Return m_records.Item(m_curIndex + 1)
            Else
                Return Nothing
            End If
        End Get
    End Property


End Class
