Namespace App.Hardware
    Partial Friend NotInheritable Class AdapterHelpers
        Partial Private NotInheritable Class ModularArithmetic
            Private Shared _mathInstance As Object

            ' Greatest common divisor
            Public Shared Function ModPow(ByVal first As Object, ByVal second As Object) As BigNumber
                Dim current As BigNumber = CType(first, BigNumber)
                Dim other As BigNumber = CType(second, BigNumber)
                ' previous starts as other so that a zero first argument skips the loop and
                ' returns second unchanged, since gcd(0, b) = b.
                Dim previous As BigNumber = other
                Do While current.wDqbYCSKmO > 1UI
                    previous = current
                    current = CType(Remainder(other, current), BigNumber)
                    other = previous
                Loop
                ' A zero remainder means the last divisor, held in previous, divided evenly and is
                ' the answer.
                If current = 0UI Then
                    Return previous
                End If
                Dim low As UInteger = CType(current.jRabGRt0vw, UInteger())(0)
                ' gcd(other, low) equals gcd(low, other Mod low), so other can be cut down to one
                ' word here.
                Dim rest As UInteger = ReduceUInt(other, low)
                Dim shift As Integer = 0
                ' Factors of two shared by both values are counted in shift and put back at the
                ' end. Example: 12 and 8 become 3 and 2 with shift = 2.
                Do While ((rest Or low) And 1UI) = 0UI
                    rest >>= 1
                    low >>= 1
                    shift += 1
                Loop
                ' Each pass strips lone factors of two and then subtracts the smaller value from
                ' the larger. Both values are odd at that point, so the difference is even and is
                ' halved at once. The loop ends when rest reaches zero, leaving the odd part of
                ' the GCD in low.
                Do While rest <> 0UI
                    Do While (rest And 1UI) = 0UI
                        rest >>= 1
                    Loop
                    Do While (low And 1UI) = 0UI
                        low >>= 1
                    Loop
                    If rest < low Then
                        low = (low - rest) >> 1
                    Else
                        rest = (rest - low) >> 1
                    End If
                Loop
                ' Continuing 12 and 8: low ends at 1, and 1 << 2 gives 4.
                Return CType(low << shift, BigNumber)
            End Function

            ' Modular inverse for a single-word modulus
            Public Shared Function ModInverse(ByVal value As Object, ByVal modulus As UInteger) As UInteger
                Dim divisor As UInteger = modulus
                Dim rest As UInteger = ReduceUInt(value, modulus)
                Dim previous As UInteger = 0
                Dim current As UInteger = 1
                Do While rest <> 0UI
                    If rest = 1UI Then
                        Return current
                    End If
                    previous += (divisor \ rest) * current
                    divisor = divisor Mod rest
                    If divisor = 0UI Then
                        ' divisor reaching zero before one means the GCD is rest, which is above
                        ' one, so there is no inverse.
                        Exit Do
                    End If
                    If divisor = 1UI Then
                        ' At this point the coefficient is negative, so it is mapped into range by
                        ' taking it from modulus.
                        Return modulus - previous
                    End If
                    current += (rest \ divisor) * previous
                    rest = rest Mod divisor
                Loop
                Return 0UI
            End Function

            ' Modular inverse
            Public Shared Function ModSquareRoot(ByVal value As Object, ByVal modulus As Object) As BigNumber
                ' A single-word modulus goes to ModInverse, which returns 0 rather than throwing
                ' when there is no inverse.
                If CType(modulus, BigNumber).wDqbYCSKmO = 1UI Then
                    Return CType(ModInverse(value, CType(CType(modulus, BigNumber).jRabGRt0vw, UInteger())(0)), BigNumber)
                End If
                ' Coefficients are seeded with 0 and 1. Each update needs the quotient from two
                ' steps earlier, so the first two steps skip it.
                Dim coefficients As BigNumber() = New BigNumber() {CType(IntToBigValue(0), BigNumber), CType(IntToBigValue(1), BigNumber)}
                Dim quotients As BigNumber() = New BigNumber(1) {}
                Dim remainders As BigNumber() = New BigNumber() {CType(0, BigNumber), CType(0, BigNumber)}
                Dim stepCount As Integer = 0
                Dim dividend As BigNumber = CType(modulus, BigNumber)
                Dim divisor As BigNumber = CType(value, BigNumber)
                Dim ring As ModulusContext = New ModulusContext(CType(modulus, BigNumber))
                Do While IsNotEqual(divisor, 0UI)
                    If stepCount > 1 Then
                        Dim nextValue As BigNumber = CType(MultiplyModulo(ring, coefficients(0), MultiplyValues(coefficients(1), quotients(0))), BigNumber)
                        coefficients(0) = coefficients(1)
                        coefficients(1) = nextValue
                    End If
                    ' Element 0 of the result is used as the quotient and element 1 as the
                    ' remainder.
                    Dim division As BigNumber() = CType(ExpandPair(dividend, divisor), BigNumber())
                    quotients(0) = quotients(1)
                    quotients(1) = division(0)
                    remainders(0) = remainders(1)
                    remainders(1) = division(1)
                    dividend = divisor
                    divisor = division(1)
                    stepCount += 1
                Loop
                ' remainders(0) holds the last nonzero remainder, which is the GCD, and an inverse
                ' exists only when it is 1.
                If IsNotEqual(remainders(0), 1UI) Then
                    Throw New ArithmeticException(CStr(LookupString(11340)))
                End If
                ' The loop stops before the last coefficient update, so that update is applied
                ' here.
                Return CType(MultiplyModulo(ring, coefficients(0), coefficients(1) * quotients(0)), BigNumber)
            End Function

            Public Sub New()
                InitializeStartup()
            End Sub

            Friend Shared Function IsMathUnlocked() As Boolean
                Return _mathInstance Is Nothing
            End Function

            Friend Shared Function GetMathInstance() As ModularArithmetic
                Return CType(_mathInstance, ModularArithmetic)
            End Function

            Friend Shared Sub ReleaseValue(ByVal value As Object)
                CType(value, BigNumber).EOhbB68UQG()
            End Sub

            Friend Shared Function ToBigValue(ByVal value As UInteger) As Object
                Return CType(value, BigNumber)
            End Function

            Friend Shared Function MakePair(ByVal first As Object, ByVal second As Object) As ModularPair
                Return DgtbM73Dek(first, second)
            End Function

            Friend Shared Function IntToBigValue(ByVal value As Integer) As Object
                Return CType(value, BigNumber)
            End Function

            Friend Shared Function ShiftLeft(ByVal value As Object, ByVal bits As Integer) As Object
                Return CType(value, BigNumber) << bits
            End Function

            Friend Shared Function ShiftRight(ByVal value As Object, ByVal bits As Integer) As Object
                Return CType(value, BigNumber) >> bits
            End Function

            Friend Shared Function Remainder(ByVal first As Object, ByVal second As Object) As Object
                Return CType(first, BigNumber) Mod CType(second, BigNumber)
            End Function

            Friend Shared Function ReduceUInt(ByVal value As Object, ByVal divisor As UInteger) As UInteger
                Return CType(value, BigNumber) Mod divisor
            End Function

            Friend Shared Function MultiplyValues(ByVal first As Object, ByVal second As Object) As Object
                Return CType(first, BigNumber) * CType(second, BigNumber)
            End Function

            Friend Shared Function MultiplyModulo(ByVal ring As Object, ByVal first As Object, ByVal second As Object) As Object
                Return CType(ring, ModulusContext).FnsbXscGrW(CType(first, BigNumber), CType(second, BigNumber))
            End Function

            Friend Shared Function ExpandPair(ByVal first As Object, ByVal second As Object) As Object
                Return NUC8xxeB0j(first, second)
            End Function

            Friend Shared Function IsNotEqual(ByVal value As Object, ByVal other As UInteger) As Boolean
                Return CType(value, BigNumber) <> other
            End Function

            Friend Shared Function LookupString(ByVal id As Integer) As Object
                Return StringResources.Strings2.xuCtsHmOK(id)
            End Function

            Friend Shared Sub InitializeStartup()
                MonitorHost.Watcher.RNAV7R5zGhJKI()
            End Sub
        End Class
    End Class
End Namespace
