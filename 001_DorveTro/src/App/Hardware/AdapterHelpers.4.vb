' Parses INI text one element per call, reading characters from a StreamReader opened on a path or
' from a supplied TextReader. Each read goes through TryReadBracketed. It peeks at the next
' character, clears the key, value and section buffers, and then handles a comment, a blank line,
' a section name or a key/value line, leaving _parseState set to what it found. ReadSection and
' ReadEntry repeat that single read until a section or an entry turns up. Comment and separator
' characters are configurable, and Close2 or Dispose releases the reader.
Imports System.IO
Imports System.Text

Namespace App.Hardware
    Partial Friend NotInheritable Class AdapterHelpers

        ''' <summary>
        ''' Implements a simple parser for ini file data.
        ''' </summary>
        Partial Friend Class IniReader
            Implements IDisposable

            Private _lineCount As Integer = 1
            Private _charCount As Integer = 1
            ''' <summary>
            ''' Reset to Comment by ClearBuffers before every element; ReadKey sets Entry, and
            ''' ReadSection and ReadEntry test this field to decide when to stop.
            ''' </summary>
            Private _parseState As ParseState = ParseState.Comment
            Private _reader As Object
            Private _keyBuilder As Object = New StringBuilder()
            Private _valueBuilder As Object = New StringBuilder()
            Private _sectionBuilder As Object = New StringBuilder()
            ''' <summary>
            ''' Becomes Interactive on each read, EndOfFile when the first peek of a read returns
            ''' -1, and Closed in Close2.
            ''' </summary>
            Private _readState As ReadState = ReadState.Initial
            ''' <summary>
            ''' Set by ReadValue once comment text has been captured into _sectionBuilder, and
            ''' cleared together with the buffers.
            ''' </summary>
            Private _hasSection As Boolean
            Private _disposed As Boolean
            ''' <summary>
            ''' When set, ReadLineValue treats a backslash followed only by whitespace up to a line
            ''' feed as a line continuation.
            ''' </summary>
            Private _allowEscapes As Boolean
            ''' <summary>
            ''' When True, a comment character ends a value in ReadLineValue; exposed through
            ''' IsActive.
            ''' </summary>
            Private _isActive As Boolean = True
            Private _commentChars As Object = New Char() {";"c}
            ''' <summary>
            ''' Any of these characters ends a key in ReadKey. The array starts with one element and
            ''' SetSeparators refuses an empty one.
            ''' </summary>
            Private _separatorChars As Object = New Char() {"="c}

            Public Property IsActive() As Boolean
                Get
                    Return _isActive
                End Get
                Set(ByVal value As Boolean)
                    _isActive = value
                End Set
            End Property

            Public Sub New(ByVal filepath As String)
                Me._reader = New StreamReader(filepath)
            End Sub

            Public Sub New(ByVal reader As TextReader)
                Me._reader = reader
            End Sub

            ''' <summary>
            ''' Reads exactly one element and returns False only when the first character peeked is
            ''' end of input.
            ''' </summary>
            Public Function ReadSectionHeader() As Boolean
                Dim result As Boolean = False

                _readState = ReadState.Interactive
                result = Me.TryReadBracketed()
                Return result
            End Function

            Public Function ReadSection() As Boolean
                Dim result As Boolean = False

                ' Each pass consumes one element, so comments, blank lines and entries before the
                ' next section are skipped; returns False if input ends first.
                Do
                    result = Me.ReadSectionHeader()
                Loop While _parseState <> ParseState.Section AndAlso result

                Return result
            End Function

            Public Function ReadEntry() As Boolean
                Dim result As Boolean = False

                Do
                    result = Me.ReadSectionHeader()
                    ' A section reached before any entry makes the call return False, so a caller
                    ' looping over entries stops at the section boundary with that section element
                    ' already read.
                    If _parseState = ParseState.Section Then
                        result = False
                        Exit Do
                    End If
                Loop While _parseState <> ParseState.Entry AndAlso result

                Return result
            End Function

            ''' <summary>
            ''' Clears the buffers and marks the reader Closed before closing the underlying reader.
            ''' </summary>
            Public Sub Close2()
                Me.ClearBuffers()
                _readState = ReadState.Closed
                If Me._reader IsNot Nothing Then
                    CloseObject(Me._reader)
                End If
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                Me.Dispose(True)
            End Sub

            Public Function CreateEmptyBuffer() As Char()
                Return New Char() {}
            End Function

            Public Sub ReleaseBuffer(ByVal buffer As Char())

            End Sub

            ''' <summary>
            ''' Returns a copy so callers cannot alter the separators held here, whereas
            ''' SetSeparators keeps the caller's array itself.
            ''' </summary>
            Public Function CopySeparators() As Char()
                Dim copy As Char() = New Char(DirectCast(_separatorChars, Array).Length - 1) {}
                CopyArrayRange(_separatorChars, 0, copy, 0, DirectCast(_separatorChars, Array).Length)
                Return copy
            End Function

            Public Sub SetSeparators(ByVal newseparators As Char())
                ' An empty set is refused because ReadKey could then never find the end of a key,
                ' and its error message reads element 0.
                If newseparators.Length < 1 Then
                    Throw New ArgumentException(DirectCast(GetString(11884), String))
                End If
                _separatorChars = newseparators
            End Sub

            ''' <summary>
            ''' The _disposed flag makes repeated calls close the reader only once; finalization is
            ''' suppressed only on the user path.
            ''' </summary>
            Protected Overridable Sub Dispose(ByVal calledbyUser As Boolean)
                If Not Me._disposed Then
                    CloseObject(Me._reader)
                    Me._disposed = True

                    If calledbyUser Then
                        SuppressFinalization(Me)
                    End If
                End If
            End Sub

            Private Sub ClearBuffers()
                DirectCast(Me._keyBuilder, StringBuilder).Remove(0, GetLength(Me._keyBuilder))
                DirectCast(Me._valueBuilder, StringBuilder).Remove(0, GetLength(Me._valueBuilder))
                DirectCast(Me._sectionBuilder, StringBuilder).Remove(0, GetLength(Me._sectionBuilder))
                Me._parseState = ParseState.Comment
                Me._hasSection = False
            End Sub

            Private Function TryReadBracketed() As Boolean
                Dim result As Boolean = True
                Dim num As Integer = Me.PeekChar()

                ' Clearing comes after the peek but before dispatch, so every element starts with
                ' empty buffers and _parseState back at Comment.
                Me.ClearBuffers()

                If Me.IsCommentChar(num) Then
                    Me._parseState = ParseState.Comment
                    Me.ReadChar()
                    Me.ReadValue()
                Else
                    Select Case num
                        Case -1
                            Me._readState = ReadState.EndOfFile
                            result = False
                        ' Tab, carriage return and space are skipped and the dispatch reruns on
                        ' the next character; the recursive result is not used, so this call still
                        ' returns True.
                        Case 9, 13, 32
                            Me.SkipWhitespace()
                            Me.TryReadBracketed()
                        ' A bare line feed is consumed and the element stays a Comment, so a blank
                        ' line yields no entry.
                        Case 10
                            Me.ReadChar()
                        ' An opening bracket starts a section name.
                        Case 91
                            Me.ReadSectionName()
                        Case Else
                            Me.ReadKey()
                    End Select
                End If

                Return result
            End Function

            Private Sub ReadValue()
                Dim num As Integer = -1

                ' Whitespace after the comment character is dropped, then the comment text up to
                ' and including the line-end character is collected and trimmed.
                Me.SkipWhitespace()
                Me._hasSection = True

                Do
                    num = Me.ReadChar()
                    AppendChar(Me._sectionBuilder, ChrW(num))
                Loop Until Me.IsLineEnd(num)

                Me.TrimBuilder(DirectCast(Me._sectionBuilder, StringBuilder))
            End Sub

            ''' <summary>
            ''' Replaces the builder's contents with the trimmed string, so callers keep using the
            ''' same builder instance.
            ''' </summary>
            Private Sub TrimBuilder(ByVal builder As StringBuilder)
                Dim output As String = builder.ToString()
                RemoveRange(builder, 0, GetLength(builder))
                builder.Append(DirectCast(TrimString(output, Nothing), String))
            End Sub

            Private Sub ReadKey()
                Dim num As Integer = -1

                Me._parseState = ParseState.Entry

                ' Characters go into the key until a separator is peeked; reaching a line end
                ' first, as in a line holding only name, throws IniFormatException.
                Do
                    num = Me.PeekChar()
                    If Me.IsSeparatorChar(num) Then
                        Exit Do
                    End If
                    If Me.IsLineEnd(num) Then
                        Throw New IniFormatException(Me, DirectCast(FormatString(GetString(11956), DirectCast(_separatorChars, Char())(0)), String))
                    End If
                    AppendChar(Me._keyBuilder, ChrW(Me.ReadChar()))
                Loop

                ' Consumes the separator itself, then the value and the rest of the line; the key
                ' is trimmed last, so a = 1 yields key a.
                Me.ReadChar()
                Me.ReadLineValue()
                Me.FinishLine()
                Me.TrimBuilder(DirectCast(Me._keyBuilder, StringBuilder))
            End Sub

            Private Sub ReadLineValue()
                Dim num As Integer = -1
                Dim inQuotes As Boolean = False
                Dim count As Integer = 0
                Dim escaped As StringBuilder = Nothing

                Me.SkipWhitespace()

                Do
                    num = Me.PeekChar()
                    If Not Me.IsWhitespaceChar(num) Then
                        count += 1
                    End If

                    ' A double quote is consumed. Only as the first non-whitespace character does
                    ' it open a quoted value; any later quote, including the closing one, ends the
                    ' value.
                    If num = 34 Then
                        Me.ReadChar()
                        If inQuotes OrElse count <> 1 Then
                            Exit Do
                        End If
                        inQuotes = True
                        Continue Do
                    End If

                    ' A quoted value cannot span lines.
                    If inQuotes AndAlso Me.IsLineEnd(num) Then
                        Throw New IniFormatException(Me, DirectCast(GetString(12028), String))
                    End If

                    ' A backslash and any following whitespace other than a line feed are
                    ' buffered, with carriage returns dropped. If a line feed follows, it is
                    ' consumed and the value continues on the next line, so a backslash at the end
                    ' of a line holding a, followed by a line holding b, gives ab.
                    If Me._allowEscapes AndAlso num = 92 Then
                        escaped = New StringBuilder()
                        escaped.Append(ChrW(Me.ReadChar()))

                        Do While Me.PeekChar() <> 10 AndAlso Me.IsWhitespaceChar(Me.PeekChar())
                            If Me.PeekChar() = 13 Then
                                Me.ReadChar()
                            Else
                                AppendChar(escaped, ChrW(Me.ReadChar()))
                            End If
                        Loop

                        If Me.PeekChar() = 10 Then
                            Me.ReadChar()
                            Continue Do
                        End If

                        ' Otherwise the backslash and the buffered whitespace are kept literally,
                        ' and the character after them is appended below.
                        AppendString(Me._valueBuilder, escaped.ToString())
                    End If

                    ' The comment character only ends the value and is not consumed here.
                    If Me._isActive AndAlso Me.IsCommentChar(num) Then
                        Exit Do
                    End If

                    If Me.IsLineEnd(num) Then
                        Exit Do
                    End If

                    DirectCast(Me._valueBuilder, StringBuilder).Append(ChrW(Me.ReadChar()))
                Loop

                ' Quoted values keep their inner spaces, so a quoted space-x-space stays as it is,
                ' while unquoted values are trimmed.
                If Not inQuotes Then
                    Me.TrimBuilder(DirectCast(Me._valueBuilder, StringBuilder))
                End If
            End Sub
        End Class
    End Class
End Namespace
