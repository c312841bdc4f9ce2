' Emulates a fixed-size character grid with a cursor, bounded by inclusive minimum and maximum X
' and Y coordinates given at construction. Text is written one character at a time at the cursor,
' which moves right and stops at the last column instead of wrapping. SetCursorStartNextLine moves
' down one row, stopping at the bottom, and returns to the first column. Display coordinates map
' to a zero-based array by subtracting the minimums, so the grid can start at any origin. ReadLine
' returns one row as a string, and LogDisplayImage uses it to write the whole grid, framed by
' dashed rules, to the debug log.
Imports System.Text
Imports App.Text

Public Class HandsetDisplayEmulator
	Private Property MinXPos As Integer = 0
	Private Property MaxXPos As Integer = 0
	Private Property MinYPos As Integer = 0
	Private Property MaxYPos As Integer = 0
	''' <summary>
	''' Holds the grid as Data(column, row) with zero-based indices; the constructor's ReDim
	''' replaces this one-cell default.
	''' </summary>
	Private Property Data As Char(,) = New Char(0, 0) {}
	Public Property CursorXPos As Integer
		Get
			Return mCursorXPos
		End Get
		Set(value As Integer)
			' The range check sits outside the Try, so an out-of-range value reaches the caller as
			' an ArgumentException; both bounds are inclusive.
			If value < MinXPos Then Throw New ArgumentException(StringTable.GetString1355() & MinXPos.ToString)
			If value > MaxXPos Then Throw New ArgumentException(StringTable.GetString1356() & MaxXPos.ToString)
			Try
				' Setting the current value again does nothing and writes no log entry.
				If mCursorXPos = value Then Return
				Main.hLog.LogDebug(DeviceDescription & StringTable.GetString1359() & value.ToString & StringTable.CachedString59())
				mCursorXPos = value
			Catch ex As Exception
				Main.hLog.LogNormal(StringTable.GetString1425() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
			End Try
		End Set
	End Property
	Private Property mCursorXPos As Integer = 0
	Public Property CursorYPos As Integer
		Get
			Return mCursorYPos
		End Get
		Set(value As Integer)
			If value < MinYPos Then Throw New ArgumentException(StringTable.GetString1355() & MinYPos.ToString)
			If value > MaxYPos Then Throw New ArgumentException(StringTable.GetString1356() & MaxYPos.ToString)
			Try
				If mCursorYPos = value Then Return
				mCursorYPos = value
				Main.hLog.LogDebug(DeviceDescription & StringTable.GetString1362() & value.ToString & StringTable.CachedString59())
			Catch ex As Exception
				Main.hLog.LogNormal(StringTable.GetString1426() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
			End Try
		End Set
	End Property
	Private Property mCursorYPos As Integer = 0
	Public Property DeviceDescription As String = String.Empty
	Public Sub New(iMinXPos As Integer, iMaxXPos As Integer, iMinYPos As Integer, iMaxYPos As Integer, sDeviceDescription As String)
		' Equal minimum and maximum are allowed and give a single column or row.
		If iMinXPos > iMaxXPos Then Throw New Exception(StringTable.GetString1364())
		If iMinYPos > iMaxYPos Then Throw New Exception(StringTable.GetString1365())
		Try
			MinXPos = iMinXPos
			MaxXPos = iMaxXPos
			MinYPos = iMinYPos
			MaxYPos = iMaxYPos
			DeviceDescription = sDeviceDescription
			' VB upper bounds are inclusive, so each axis gets max minus min plus one cells; for
			' example X 1 to 16 and Y 1 to 2 gives a 16 by 2 grid indexed 0..15 and 0..1.
			ReDim Data(0 To (MaxXPos - MinXPos), 0 To (MaxYPos - MinYPos))
			' Clear blanks every cell and puts the cursor at (MinXPos, MinYPos), so a new instance
			' starts empty at the top-left.
			Clear()
		Catch ex As Exception
			Main.hLog.LogNormal(StringTable.GetString1427() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
		End Try
	End Sub
	Public Sub Clear()
		Try
			' Each row is blanked through ClearLine, which also writes one debug entry per row.
			For YPos As Integer = MinYPos To MaxYPos
				ClearLine(YPos)
			Next
			CursorXPos = MinXPos
			CursorYPos = MinYPos
		Catch ex As Exception
			Main.hLog.LogNormal(StringTable.GetString1428() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
		End Try
	End Sub
	Public Sub ClearCurrentLine()
		Try
			' Only the row is blanked; the cursor stays where it was.
			ClearLine(CursorYPos)
		Catch ex As Exception
			Main.hLog.LogNormal(StringTable.GetString1429() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
		End Try
	End Sub
	Public Sub ClearLine(iYPos As Integer)
		If iYPos < MinYPos Then Throw New ArgumentException(StringTable.GetString1355() & MinYPos.ToString, StringTable.GetString1371())
		If iYPos > MaxYPos Then Throw New ArgumentException(StringTable.GetString1356() & MaxYPos.ToString, StringTable.GetString1371())
		Try
			For XPos As Integer = MinXPos To MaxXPos
				' Every cell in the row is set to a space, with the offsets turning display
				' coordinates into array indices.
				Data(XPos - MinXPos, iYPos - MinYPos) = ChrW(32)
			Next
			Main.hLog.LogDebug(DeviceDescription & StringTable.GetString1430() & iYPos.ToString & StringTable.CachedString59())
		Catch ex As Exception
			Main.hLog.LogNormal(StringTable.GetString1431() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
		End Try
	End Sub
	Public Sub SetCursorStartNextLine()
		Try
			' On the bottom row the cursor stays on that row, so later text overwrites it rather
			' than scrolling.
			If CursorYPos < MaxYPos Then CursorYPos = CursorYPos + 1
			CursorXPos = MinXPos
		Catch ex As Exception
			Main.hLog.LogNormal(StringTable.GetString1432() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
		End Try
	End Sub
	Public Sub Write(sText As String)
		Try
			' Nothing is ignored. Each character goes through the single-character overload, so
			' the cursor moves once per character and never jumps to a new line.
			If sText Is Nothing Then Return
			For Each c As Char In sText
				Write(c)
			Next
		Catch ex As Exception
			Main.hLog.LogNormal(StringTable.GetString1433() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
		End Try
	End Sub
	Public Sub Write(character As Char)
		Try
			' A character that IsPrintable rejects is stored as a question mark, so it still takes
			' up one cell.
			If UtilitiesModule.IsPrintable(character) = True Then
				Data(CursorXPos - MinXPos, CursorYPos - MinYPos) = character
				Select Case character
					Case ChrW(32)
						Main.hLog.LogDebug(DeviceDescription & StringTable.GetString1386() & CursorXPos.ToString & StringTable.CachedString97() & CursorYPos.ToString & StringTable.CachedString59())
					Case Else
						Main.hLog.LogDebug(DeviceDescription & StringTable.GetString1434() & character & StringTable.GetString1435() & CursorXPos.ToString & StringTable.CachedString97() & CursorYPos.ToString & StringTable.CachedString59())
				End Select
			Else
				Data(CursorXPos - MinXPos, CursorYPos - MinYPos) = ChrW(63)
				Main.hLog.LogDebug(DeviceDescription & StringTable.GetString1389() & CursorXPos.ToString & StringTable.CachedString97() & CursorYPos.ToString & StringTable.CachedString59())
			End If
			' At the last column the cursor stays put and later characters overwrite that cell;
			' with X 0 to 3, writing "ABCDE" leaves "ABCE" on the row.
			If CursorXPos < MaxXPos Then CursorXPos = CursorXPos + 1
		Catch ex As Exception
			Main.hLog.LogNormal(StringTable.GetString1433() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
		End Try
	End Sub
	Public Function ReadLine(iYPos As Integer) As String
		If iYPos < MinYPos Then Throw New ArgumentException(StringTable.GetString1355() & MinYPos.ToString, StringTable.GetString1371())
		If iYPos > MaxYPos Then Throw New ArgumentException(StringTable.GetString1356() & MaxYPos.ToString, StringTable.GetString1371())
		Try
			Dim sb As New StringBuilder
			' The result always has MaxXPos minus MinXPos plus one characters, trailing spaces
			' included.
			For XPos As Integer = MinXPos To MaxXPos
				sb.Append(Data(XPos - MinXPos, iYPos - MinYPos))
			Next
			Return sb.ToString
		Catch ex As Exception
			Main.hLog.LogNormal(StringTable.GetString1436() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
			' Unlike the other methods, the error is logged and then rethrown, so
			' LogDisplayImage's handler also sees it.
			Throw
		End Try
	End Function
	Public Sub LogDisplayImage()
		Try
			' The dashed rule is exactly as wide as one grid row.
			Main.hLog.LogDebug(DeviceDescription & StringTable.GetString1392() & New String("-"c, MaxXPos - MinXPos + 1) & StringTable.CachedString1041())
			For YPos As Integer = MinYPos To MaxYPos
				Main.hLog.LogDebug(DeviceDescription & StringTable.GetString1393() & ReadLine(YPos) & StringTable.GetString1394())
			Next
			Main.hLog.LogDebug(DeviceDescription & StringTable.GetString1392() & New String("-"c, MaxXPos - MinXPos + 1) & StringTable.CachedString1041())
		Catch ex As Exception
			Main.hLog.LogNormal(StringTable.GetString1437() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
		End Try
	End Sub
End Class
