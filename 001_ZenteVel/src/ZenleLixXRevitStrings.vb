Imports System.Math

Public Module ZenleLixXRevitStrings
   ''' <summary>
   ''' Returns True only when a trimmed name equals the trimmed InName. SuitableNewName is always
   ''' set. It is InName itself when no name starts with it, otherwise the trimmed name plus "-" and
   ''' one more than the largest number after that prefix. Prefix matching ignores case. With InName
   ''' "Beam" and names "Beam" and "Beam-1", the suffix "-1" reads as -1, Abs gives 1, and the
   ''' result is "Beam-2".
   ''' </summary>
   Public Function CheckIfNamePresentInList(ByVal InName As String, _
      ByRef names As List(Of String), ByRef SuitableNewName As String) As Boolean
      'Checks if a term at its letter-for-letter counterpart exists already;
      'Also checks if a term beginning with an identical string exists.
      'Purpose:   Determine if InName exists already
      'Called by:  Access SaveMembers sub procedure
      'Date:   6/18/2007
      ' 2/28/01
      '------------------------------------------
      Dim SExists As Boolean = False
      Dim LEls() As Double
      Dim LLCase As String = "", LLWhat As String = "", lllen As Integer
      Dim LMin As Double
      Dim MinPoint() As Integer
      Dim BegCount As Integer = 0

      'Convert LLCase to trimmed string
      LLCase = ""
      LLWhat = ""

      LLCase = Trim(InName)    ' Convert possible term to trimmed string
      For BegCount = 0 To names.Count - 1
         LLWhat = Trim(names(BegCount))    ' Convert term in list to trimmed string
         If LLCase = LLWhat Then
            SExists = True
         End If

         ' --- Determine if term is found at start of an existing term.
         If InStr(LLWhat, LLCase, vbTextCompare) = 1 Then
            'beginning happens but may be longer than LLCase.
            lllen = lllen + 1
            ReDim Preserve MinPoint(lllen)
            ReDim Preserve LEls(lllen)
            MinPoint(lllen) = BegCount
            If Len(LLCase) < Len(LLWhat) Then
               ' Val reads the leading number and stops at the first other character, so a suffix
               ' "-2a" gives 2 and "X" gives 0.
               LEls(lllen) = Abs(Val(Mid(LLWhat, Len(LLCase) + 1, Len(LLWhat) - Len(LLCase))))
            Else
               LEls(lllen) = 0.0
            End If
            If lllen = 1 Then
               LMin = LEls(lllen)
            ElseIf LMin < LEls(lllen) Then
               LMin = LEls(lllen)
            End If
         End If
      Next
      If SExists Or lllen > 0 Then
         ' Str puts a leading space before positive numbers, hence Trim.
         SuitableNewName = LLCase & "-" & Trim(Str(LMin + 1))
      Else
         SuitableNewName = InName
      End If

      Return SExists
   End Function
   Private Function RemoveEndNumeric(ByVal InString As String) As String
      'Purpose:   If an input string has numeric characters at end, strip these
      '           from the string.

      Dim N_character As String = ""
      Dim n_numcount As Integer = 0
      Dim LLLen As Integer
      Dim j As Integer

      If InString = "" Then
         RemoveEndNumeric = "Untitled"
         Exit Function
      End If

      LLLen = Len(InString)
      ' Scans back from the end, and the first non-numeric character ends the strip, so "AB12"
      ' gives "AB". When the scan reaches the first character, that character alone is returned,
      ' so "123" gives "1".
      For j = LLLen To 1 Step -1
         n_numcount = n_numcount + 1
         If j = 1 Then RemoveEndNumeric = Mid(InString, 1, 1) : Exit Function
         If IsNumeric(Mid(InString, j, 1)) Then

         Else
            N_character = Mid(InString, 1, LLLen - n_numcount + 1)
            Exit For
         End If
      Next

      If N_character = "" Then N_character = InString
      RemoveEndNumeric = N_character
   End Function
   Public Function ConvertToArchitectUnits(ByVal InValueInFt As Double) As String
      'Purpose:   Convert decimal feet to architect's units
      'Called by:      Sub ShowPlanesOnLevels
      'Calls:            None
      'Date:            10/18/00
      '------------------------------------------------------------------

      Dim FeetNumber As Double = 0
      Dim FeetNo As Integer = 0
      Dim InchNo As Double = 0
      Dim ReturnString As String = ""

      ' Fix truncates toward zero, and the sign goes with the feet when there are any: 5.5 gives
      ' 5' - 6" and -2.5 gives -2' - 6". Inches are rounded to two places after the split; 12"
      ' rounded up carries to the feet, so 5.9999 gives 6' - 0".
      FeetNo = CInt(Fix(InValueInFt))
      FeetNumber = InValueInFt - FeetNo
      InchNo = FeetNumber * 12
      InchNo = Math.Round(InchNo, 2)
      If Math.Abs(InchNo) = 12 Then FeetNo += Math.Sign(InchNo) : InchNo = 0
      ReturnString = ""
      If FeetNo <> 0 Then ReturnString = CStr(FeetNo) & "' - " : InchNo = Math.Abs(InchNo)
      ReturnString = ReturnString & CStr(InchNo) & """"
      If InchNo = 0 And FeetNo = 0 Then ReturnString = "0"
      ConvertToArchitectUnits = ReturnString
   End Function

End Module
