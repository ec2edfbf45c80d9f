' Turns a block of raw register bytes read from one piece of equipment into status text and merges
' it into that equipment's XML status file in the IOSTATUS folder under strStartupPath. Bytes are
' first paired into register values. Then strType and the EquipmentTypeGroup of myLocalDataRow
' choose which registers are decoded and how: as characters of a 16-character binary string, as
' numbers scaled to tenths, as colon-joined pairs, or as set-point codes. Each decoded value is
' passed to WriteToXmlIOStatus together with the dataset loaded from the file, and the set
' returned by the last call in a branch is written back over the file. When IOStatusFlag is set,
' the file is then handed to MSMQ and the flag is cleared.
Imports System.Data.OleDb
Imports System.IO


Partial Public Class clsPollEquipment

	''' <summary>
	''' Every branch reads IOStatusRegisters at fixed indexes, so values must hold enough bytes for
	''' the highest index the chosen strType uses: 4 bytes for type "0", 14 for type "4" (register
	''' 6) and 26 for type "5" (register 12). A missing register raises an exception before any
	''' write, the outer Catch logs it, and for that call both the file write and the MSMQ send are
	''' skipped.
	''' </summary>
	Private Sub IoStatus(ByVal values() As Byte, Optional ByVal strType As String = "0")
		WriteLogFileStatus("IOStatus Start" + TranslateDateTime(DateTime.Now) + "" & myLocalDataRow("EquipmentId"), "IOStatus")
		Dim WrittenDataSet As New DataSet
		Dim WrittenDataSetSend As New DataSet
		' The upper bound is values.Length / 2 - 1, rounded by CInt. For example, 8 bytes give
		' registers 0 to 3, and 0 bytes give an empty array. With 5 bytes, 1.5 rounds to 2, so
		' three registers are made and the third pair reads past the end of values.
		Dim IOStatusRegisters(CInt(values.Length / 2 - 1)) As Long
		' valpointer moves forward only after a read succeeds, so register n is built from bytes
		' 2n and 2n+1. When a read fails, the register keeps its default of 0.
		Dim valpointer As Integer = 0

		For counter As Integer = 0 To IOStatusRegisters.Length - 1
			Try
				IOStatusRegisters(counter) = GetRegisterValue(values(valpointer), values(valpointer + 1))
				valpointer += 2
			Catch ex As Exception
				Call WriteErrorLogFile(ex.ToString, "IoStatus-Making Data")
			End Try
		Next

		Try
			' The file is created from IOStatusDataSet only when it is missing. An existing file
			' is loaded as it stands and serves as the starting point for this call's updates.
			If Not File.Exists(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml") Then
				CreateIOStatusXml(myDataSet, IOStatusDataSet)
			End If
			WrittenDataSet.ReadXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")

			Dim LastReadValue1 As String
			Dim LastReadValue2 As String
			If WrittenDataSet IsNot Nothing Then
				' Type "0" decodes registers 0 and 1 into 16-character binary strings. Each
				' Substring(k, 1) below tests character k (0 to 15) and writes one of two fixed
				' texts. DC equipment reads different positions for some slots and passes 19 to 23
				' as the second argument for those slots.
				If strType = "0" Then
					LastReadValue1 = DecimalToBinary(IOStatusRegisters(0))
					LastReadValue2 = DecimalToBinary(IOStatusRegisters(1))
					LastReadValue1 = MakeString(LastReadValue1, 16)
					LastReadValue2 = MakeString(LastReadValue2, 16)
					If myLocalDataRow("EquipmentTypeGroup") = "DC" Then
						' For DC equipment, character 11 of register 0 feeds slot 0; for other
						' groups, character 10 does.
						If (LastReadValue1.Substring(11, 1) = "0") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 19, "OFF")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 19, "ON")
						End If
					Else
						If (LastReadValue1.Substring(10, 1) = "0") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 1, "OFF")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 1, "ON")
						End If
					End If
					If myLocalDataRow("EquipmentTypeGroup") = "DC" Then
						If (LastReadValue1.Substring(10, 1) = "0") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 1, 20, "OFF")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 1, 20, "ON")
						End If
					Else
						If (LastReadValue1.Substring(13, 1) = "0") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 1, 2, "OFF")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 1, 2, "ON")
						End If
					End If
					' Slot 2 reads character 12 for every group.
					If (LastReadValue1.Substring(12, 1) = "0") Then
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 2, 3, "OFF")
					Else
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 2, 3, "ON")
					End If
					' Both group branches read character 9 and pass identical arguments, so slot 3
					' behaves the same for every group.
					If myLocalDataRow("EquipmentTypeGroup") = "DC" Then
						If (LastReadValue1.Substring(9, 1) = "0") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 3, 4, "OFF")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 3, 4, "ON")
						End If
					Else
						If (LastReadValue1.Substring(9, 1) = "0") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 3, 4, "OFF")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 3, 4, "ON")
						End If
					End If
					If (LastReadValue1.Substring(8, 1) = "0") Then
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 4, 5, "OFF")
					Else
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 4, 5, "ON")
					End If
					' For DC equipment, slot 5 reports OPEN or CLOSED from character 6 under id
					' 21; for other groups, it reports OFF or ON from character 11 under id 6.
					If myLocalDataRow("EquipmentTypeGroup") = "DC" Then
						If (LastReadValue1.Substring(6, 1) = "0") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 5, 21, "OPEN")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 5, 21, "CLOSED")
						End If
					Else
						If (LastReadValue1.Substring(11, 1) = "0") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 5, 6, "OFF")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 5, 6, "ON")
						End If
					End If
					' Each water level and the door status are also logged as the raw character,
					' at level 2, before the slot is written.
					Call WriteLogFile("WATER LEVEL 1 : " + LastReadValue1.Substring(7, 1).ToString, 2, myLocalDataRow("EquipmentId"))
					If (LastReadValue1.Substring(7, 1) = "0") Then
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 6, 7, "LOW")
					Else
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 6, 7, "OK")
					End If
					Call WriteLogFile("WATER LEVEL 2 : " + LastReadValue1.Substring(6, 1).ToString, 2, myLocalDataRow("EquipmentId"))
					If (LastReadValue1.Substring(6, 1) = "0") Then
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 7, 8, "LOW")
					Else
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 7, 8, "OK")
					End If
					Call WriteLogFile("DOOR STATUS : " + LastReadValue1.Substring(5, 1).ToString, 2, myLocalDataRow("EquipmentId"))
					If myLocalDataRow("EquipmentTypeGroup") = "DC" Then
						If (LastReadValue1.Substring(5, 1) = "0") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 8, 22, "OPEN")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 8, 22, "CLOSED")
						End If
					Else
						If (LastReadValue1.Substring(5, 1) = "0") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 8, 9, "OPEN")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 8, 9, "CLOSED")
						End If
					End If
					' Slots 9 to 17 all come from the register 1 string, at positions that do not
					' follow slot order (15, 13, 12, 14, 10, 6, 2, 1, 11).
					If (LastReadValue2.Substring(15, 1) = "0") Then
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 9, 10, "OFF")
					Else
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 9, 10, "ON")
					End If
					If (LastReadValue2.Substring(13, 1) = "0") Then
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 10, 11, "OFF")
					Else
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 10, 11, "ON")
					End If
					If (LastReadValue2.Substring(12, 1) = "0") Then
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 11, 12, "OFF")
					Else
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 11, 12, "ON")
					End If
					If (LastReadValue2.Substring(14, 1) = "0") Then
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 12, 13, "OFF")
					Else
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 12, 13, "ON")
					End If
					If (LastReadValue2.Substring(10, 1) = "0") Then
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 13, 14, "OFF")
					Else
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 13, 14, "ON")
					End If
					If myLocalDataRow("EquipmentTypeGroup") = "DC" Then
						If (LastReadValue2.Substring(6, 1) = "0") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 14, 23, "OFF")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 14, 23, "ON")
						End If
					Else
						If (LastReadValue2.Substring(6, 1) = "0") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 14, 15, "OFF")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 14, 15, "ON")
						End If
					End If
					If (LastReadValue2.Substring(2, 1) = "0") Then
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 15, 16, "OFF")
					Else
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 15, 16, "ON")
					End If
					If (LastReadValue2.Substring(1, 1) = "0") Then
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 16, 17, "OFF")
					Else
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 16, 17, "ON")
					End If
					' Only the set returned by this final call is saved, so any new slot must be
					' written before it, or its return must be the one saved.
					If (LastReadValue2.Substring(11, 1) = "0") Then
						WrittenDataSetSend = WriteToXmlIOStatus(WrittenDataSet, myDataSet, 17, 18, "OFF")
					Else
						WrittenDataSetSend = WriteToXmlIOStatus(WrittenDataSet, myDataSet, 17, 18, "ON")
					End If

					' The returned set is written over the same path that was read.
					WrittenDataSetSend.WriteXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")
				ElseIf myLocalDataRow("EquipmentTypeGroup") = "TC" Or myLocalDataRow("EquipmentTypeGroup") = "LO" Or myLocalDataRow("EquipmentTypeGroup") = "VO" Then
					If strType = "1" Then
						' Values are scaled to tenths with the leading-zero option on and digit
						' grouping off. For example, register 253 gives "25.3" and register 5
						' gives "0.5".
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 24, 24, FormatNumber((Convert.ToDouble(IOStatusRegisters(0)) * 0.1).ToString, 1, TriState.True, TriState.False, TriState.False).ToString)
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 25, 25, FormatNumber((Convert.ToDouble(IOStatusRegisters(1)) * 0.1).ToString, 1, TriState.True, TriState.False, TriState.False).ToString)
						WrittenDataSetSend = WriteToXmlIOStatus(WrittenDataSet, myDataSet, 26, 26, FormatNumber((Convert.ToDouble(IOStatusRegisters(2)) * 0.1).ToString, 1, TriState.True, TriState.False, TriState.False).ToString)
						WrittenDataSetSend.WriteXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")
					ElseIf strType = "2" Then
						' Register 0 is paired with register 2 and register 1 with register 3.
						' Each side is passed through MakeString1 with widths 3 and 2 and the two
						' are joined by a colon, so this type needs four registers.
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 27, 27, MakeString1(IOStatusRegisters(0), 3) & ":" & MakeString1(IOStatusRegisters(2), 2))
						WrittenDataSetSend = WriteToXmlIOStatus(WrittenDataSet, myDataSet, 28, 28, MakeString1(IOStatusRegisters(1), 3) & ":" & MakeString1(IOStatusRegisters(3), 2))
						WrittenDataSetSend.WriteXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")
					ElseIf strType = "3" Then
						Dim tmp As String = DecimalToBinary(IOStatusRegisters(0))
						tmp = MakeString(tmp, 16)
						Dim StatusText As String = String.Empty
						' Register 1 values 0 to 3 map to SP1 to SP4. Any other value leaves
						' StatusText empty, and that empty text is still written to slot 30.
						If (IOStatusRegisters(1).ToString = "0") Then
							StatusText = "SP1"
						ElseIf (IOStatusRegisters(1).ToString = "1") Then
							StatusText = "SP2"
						ElseIf (IOStatusRegisters(1).ToString = "2") Then
							StatusText = "SP3"
						ElseIf (IOStatusRegisters(1).ToString = "3") Then
							StatusText = "SP4"
						End If
						' Character 5 of the register 0 string decides between RUN and OFF.
						If (tmp.Substring(5, 1) = "1") Then
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 29, 29, "RUN")
						Else
							Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 29, 29, "OFF")
						End If
						WrittenDataSetSend = WriteToXmlIOStatus(WrittenDataSet, myDataSet, 30, 30, StatusText)
						WrittenDataSetSend.WriteXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")
					End If
				End If
				' This check runs separately from the chain above, for any strType, but only type
				' "4" acts on it.
				If myLocalDataRow("EquipmentTypeGroup") = "PS" Or myLocalDataRow("EquipmentTypeGroup") = "PSH" Then
					Dim TempSetPoint As String = "0"
					Dim CurrentReadSetPoint As String = "0"
					Dim RelayNo As String = "0"
					Dim RelayStatusNo As String = "0"
					If strType = "4" Then
						' Long registers assigned to String variables become their decimal digits.
						' Registers 0 and 5 are written raw, while registers 2 and 6 are scaled to
						' tenths.
						RelayNo = IOStatusRegisters(0)
						RelayStatusNo = FormatNumber((Convert.ToDouble(IOStatusRegisters(2)) * 0.1).ToString, 1, TriState.True, TriState.False, TriState.False).ToString
						TempSetPoint = IOStatusRegisters(5)
						CurrentReadSetPoint = FormatNumber((Convert.ToDouble(IOStatusRegisters(6)) * 0.1).ToString, 1, TriState.True, TriState.False, TriState.False).ToString
						' All four writes use first argument 0, with ids 33, 34, 31 and 32 in that
						' order. The last one, id 32, supplies the saved set.
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 33, RelayNo)
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 34, RelayStatusNo)
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 31, TempSetPoint)
						WrittenDataSetSend = WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 32, CurrentReadSetPoint)
						WrittenDataSetSend.WriteXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")
					End If
				End If
				' For SHC equipment, type "5" writes four raw registers and type "6" writes a
				' single ON/OFF value.
				If myLocalDataRow("EquipmentTypeGroup") = "SHC" Then
					Dim TempSetPoint As String = "0"
					Dim CurrentReadSetPoint As String = "0"
					Dim CalSetPoint As String = "0"
					Dim ControlSetPoint As String = "0"
					Dim HighSetPoint As String = "0"
					If strType = "5" Then
						CalSetPoint = IOStatusRegisters(0)
						' Type "5" reads registers 0, 10, 11 and 12, so it needs at least 13
						' registers even though registers 1 to 9 are not used.
						ControlSetPoint = IOStatusRegisters(10)
						TempSetPoint = IOStatusRegisters(11)
						CurrentReadSetPoint = IOStatusRegisters(12)
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 35, TempSetPoint)
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 36, CurrentReadSetPoint)
						Call WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 37, CalSetPoint)
						WrittenDataSetSend = WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 38, ControlSetPoint)
						WrittenDataSetSend.WriteXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")
					End If
					If strType = "6" Then
						HighSetPoint = IOStatusRegisters(0)
						' HighSetPoint holds register 0 as text, so only a value of exactly 1
						' writes ON. Any other value, including 2, writes OFF.
						If HighSetPoint = "1" Then
							WrittenDataSetSend = WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 39, "ON")
						Else
							WrittenDataSetSend = WriteToXmlIOStatus(WrittenDataSet, myDataSet, 0, 39, "OFF")
						End If
						WrittenDataSetSend.WriteXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")
					End If

				End If

			End If
			' The file is sent as it stands on disk, even when no branch above rewrote it. The
			' flag is cleared only after MSMQ returns, so if the send throws, the flag stays set
			' and the next call tries again.
			If IOStatusFlag Then
				MSMQ(myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus.xml", strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml", "IOSTATUS", myLocalDataRow("EquipmentMasterId").ToString)
				IOStatusFlag = False
			End If
		Catch ex As Exception
			' Any failure after the register loop ends the remaining writes for this call. The
			' error is logged rather than passed to the caller.
			Call WriteErrorLogFile(ex.ToString, "IoStatus")
		Finally
			' Both datasets are disposed whether the method finishes normally or fails.
			If WrittenDataSet IsNot Nothing Then
				WrittenDataSet.Dispose()
			End If
			If WrittenDataSetSend IsNot Nothing Then
				WrittenDataSetSend.Dispose()
			End If
		End Try

	End Sub


End Class
