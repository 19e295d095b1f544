Imports System.Management
Imports System.Security.Cryptography
Imports System.Text

Namespace App.Hardware
Partial Friend NotInheritable Class AdapterHelpers

	Partial Friend Class ColorConverter

		Friend Shared ResultValue As Object

		Friend Shared IsCacheLoaded As Boolean

		Friend Shared IsEnabled As Boolean

		Friend Shared IsReady As Boolean

		Friend Shared IsLocked As Boolean

		Private Shared StoredText As Object

		Private Shared BufferText As Object

		Private Shared Entries As Object

		Private Shared Records As Object

		Private Shared IsDirty As Boolean

		Friend Shared Instance As Object

		Public Shared Function GetHardwareId() As String
			' The first call computes the code; any later call returns the cached value, including
			' a cached fallback. The static constructor sets ResultValue to "" so that the first
			' call does the work.
			If GetLength(ResultValue) > 0 Then
				Return CStr(ResultValue)
			End If
			Dim sourceBytes() As Byte
			Dim decodedBytes() As Byte
			Try
				Dim idText As String = CStr(CallWithFlags(True, True, True, False))

				sourceBytes = AdapterHelpers.pcCIcwHwyJ(idText)

				Codec.tLWOSs8Eur()

				decodedBytes = DirectCast(DecodeBytes(idText), Byte())

				idText = ""

				Dim i As Integer
				i = 0
				' The decoded bytes are appended before the source bytes. Changing this order, or
				' the format string, changes every machine code already issued.
				While i < decodedBytes.Length

					idText = idText & decodedBytes(i).ToString(CStr(LookupString(9858)))

					i = i + 1
				End While
				Dim i1 As Integer
				i1 = 0
				While i1 < sourceBytes.Length

					idText = idText & sourceBytes(i1).ToString(CStr(LookupString(9858)))

					i1 = i1 + 1
				End While
				' Only the first 20 characters are kept. If the combined text is shorter,
				' Substring throws and the Catch stores the fallback code instead.
				idText = idText.Substring(0, 20)

				' This splits the 20 characters at positions 0, 4, 8, 12 and 16 into five groups
				' of four, with a separator between each pair. The result is 20 characters plus
				' four separators. The last separator is looked up directly rather than through
				' LookupString, but it uses the same entry, so all four match.
				idText = idText.Substring(0, 4) & CStr(LookupString(1566)) & idText.Substring(4, 4) & CStr(LookupString(1566)) & idText.Substring(8, 4) & CStr(LookupString(1566)) & idText.Substring(12, 4) & StringResources.Strings2.xuCtsHmOK(1566) & idText.Substring(16, 4)

				ResultValue = idText

			Catch
				' Any failure above caches this fixed code, so the hardware is not queried again
				' for the life of the process.
				ResultValue = LookupString(10728)
			End Try
			Return CStr(ResultValue)
		End Function

		Shared Sub New()
			StartWatcher()
			' An empty string, not Nothing, keeps GetLength in GetHardwareId from failing on the
			' first call.
			ResultValue = ""
			IsCacheLoaded = True
			IsEnabled = True
			IsReady = True
			IsLocked = False
			StoredText = ""
			BufferText = ""
			Entries = New ArrayList()
			Records = New ArrayList()
			IsDirty = False
		End Sub

		Friend Shared Function LookupString(ByVal id As Integer) As Object
			Return StringResources.Strings2.xuCtsHmOK(id)
		End Function

		Friend Shared Function CallWithFlags(ByVal first As Boolean, ByVal second As Boolean, ByVal third As Boolean, ByVal fourth As Boolean) As Object
			Return AdapterHelpers.oTOIaDMsh0(first, second, third, fourth)
		End Function

		Friend Shared Function ToByteArray(ByVal value As Object) As Object
			Return AdapterHelpers.pcCIcwHwyJ(value)
		End Function

		Friend Shared Sub ResetState()
			Codec.tLWOSs8Eur()
		End Sub

		Friend Shared Function ConcatStrings(ByVal first As Object, ByVal second As Object) As Object
			Return String.Concat(CStr(first), CStr(second))
		End Function

		Friend Shared Function SubstringOf(ByVal text As Object, ByVal startIndex As Integer, ByVal length As Integer) As Object
			Return CStr(text).Substring(startIndex, length)
		End Function

		Friend Shared Function IsInstanceNull() As Boolean
			Return Instance Is Nothing
		End Function

		Friend Shared Function GetInstance() As ColorConverter
			Return DirectCast(Instance, ColorConverter)
		End Function

		Friend Shared Function DispatchQuery(ByVal first As Boolean, ByVal second As Boolean, ByVal third As Boolean, ByVal fourth As Boolean) As Object
			Return AdapterHelpers.NodIUVj9kR(first, second, third, fourth)
		End Function

		Friend Shared Function DecodeBytes(ByVal value As Object) As Object
			Return Codec.GxiO4c6AUq(value)
		End Function

		Friend Shared Function CallAlternate(ByVal first As Boolean, ByVal second As Boolean, ByVal third As Boolean, ByVal fourth As Boolean) As Object
			Return AdapterHelpers.KtBIMttA7k(first, second, third, fourth)
		End Function

		Friend Shared Function CallSecondary(ByVal first As Boolean, ByVal second As Boolean, ByVal third As Boolean, ByVal fourth As Boolean) As Object
			Return AdapterHelpers.MuM1Pr3xbt(first, second, third, fourth)
		End Function

		Friend Shared Function CallTertiary(ByVal first As Boolean, ByVal second As Boolean, ByVal third As Boolean, ByVal fourth As Boolean) As Object
			Return AdapterHelpers.Cpf11QGSWY(first, second, third, fourth)
		End Function

		Friend Shared Function CallQuaternary(ByVal first As Boolean, ByVal second As Boolean, ByVal third As Boolean, ByVal fourth As Boolean) As Object
			Return AdapterHelpers.rJG1xOIUoA(first, second, third, fourth)
		End Function

		Friend Shared Sub StartWatcher()
			MonitorHost.Watcher.RNAV7R5zGhJKI()
		End Sub

		Friend Shared Function ToByte(ByVal value As Object) As Byte
			Return Convert.ToByte(CStr(value))
		End Function

		Friend Shared Function MakeColor(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As Color
			Return Color.FromArgb(red, green, blue)
		End Function

		Friend Shared Sub DrawIconAt(ByVal graphics As Object, ByVal icon As Object, ByVal x As Integer, ByVal y As Integer)
			DirectCast(graphics, Graphics).DrawIcon(DirectCast(icon, Icon), x, y)
		End Sub

		Friend Shared Function ToUpperCase(ByVal text As Object) As Object
			Return CStr(text).ToUpper()
		End Function

		Friend Shared Function ReplaceText(ByVal text As Object, ByVal oldValue As Object, ByVal newValue As Object) As Object
			Return CStr(text).Replace(CStr(oldValue), CStr(newValue))
		End Function

		Friend Shared Function TrimText(ByVal text As Object) As Object
			Return CStr(text).Trim()
		End Function

		Friend Shared Function GetLength(ByVal text As Object) As Integer
			Return CStr(text).Length
		End Function

		Friend Shared Sub Initialize()
			JfCbZvL03I()
		End Sub

		Friend Shared Function IsNotEqual(ByVal first As Object, ByVal second As Object) As Boolean
			Return Not String.Equals(CStr(first), CStr(second))
		End Function

		Friend Shared Function ListContains(ByVal list As Object, ByVal item As Object) As Boolean
			Return DirectCast(list, ArrayList).Contains(item)
		End Function

		Friend Shared Function GetUnderlyingValue() As Object
			Return AdapterHelpers.f6o1dy6P8o()
		End Function

		Friend Shared Function LookupResource(ByVal key As Object) As Object
			Return StringResources.Strings2.IITmRxksZ(key)
		End Function

		Friend Shared Function GetUnicodeEncoding() As Object
			Return Encoding.Unicode
		End Function

		Friend Shared Function GetEncoding() As Object
			Return AdapterHelpers.HAy15DRPiW()
		End Function

		Friend Shared Function EncodeText(ByVal encoding As Object, ByVal text As Object) As Object
			Return DirectCast(encoding, Encoding).GetBytes(CStr(text))
		End Function

		Friend Shared Function GetManagementItems() As Object
			Return Queries.StP8L9aHWC()
		End Function

		Friend Shared Function AddEntry(ByVal list As Object, ByVal item As Object) As Integer
			Return DirectCast(list, ArrayList).Add(item)
		End Function

		Friend Shared Function GetItemEnumerator(ByVal collection As Object) As Object
			Return DirectCast(collection, ManagementObjectCollection).GetEnumerator()
		End Function

		Friend Shared Function GetCurrentItem(ByVal enumerator As Object) As Object
			Return DirectCast(enumerator, ManagementObjectCollection.ManagementObjectEnumerator).Current
		End Function

		Friend Shared Function GetPropertyValue(ByVal item As Object, ByVal propertyName As Object) As Object
			Return DirectCast(item, ManagementBaseObject)(CStr(propertyName))
		End Function

		Friend Shared Function MoveToNextItem(ByVal enumerator As Object) As Boolean
			Return DirectCast(enumerator, ManagementObjectCollection.ManagementObjectEnumerator).MoveNext()
		End Function

		Friend Shared Sub DisposeObject(ByVal value As Object)
			DirectCast(value, IDisposable).Dispose()
		End Sub

		Friend Shared Function GetSearcher() As Object
			Return AdapterHelpers.Sqt1b7b9yC()
		End Function

		Friend Shared Function RunQuery(ByVal searcher As Object) As Object
			Return DirectCast(searcher, ManagementObjectSearcher).Get()
		End Function

		Friend Shared Function IsEqual(ByVal first As Object, ByVal second As Object) As Boolean
			Return String.Equals(CStr(first), CStr(second))
		End Function

		Friend Shared Function GetCharAt(ByVal text As Object, ByVal index As Integer) As Char
			Return CStr(text).Chars(index)
		End Function

		Friend Shared Function ToChar(ByVal value As Integer) As Char
			Return Convert.ToChar(value)
		End Function

		Friend Shared Function ConcatAll(ByVal parts As Object) As Object
			Return String.Concat(DirectCast(parts, String()))
		End Function
	End Class

	Partial Friend Class PortableRsa
		Inherits RSA

		Private ModulusLength As Integer

		Friend Shared DefaultProvider As Object

		Public Sub New()
			P0PMnt9MkckqelcJEuh()
			' The default block size is 128 bytes, which is a 1024-bit modulus.
			Me.ModulusLength = 128
		End Sub

		Public Sub New(ByVal dwKeySize As Integer)
			P0PMnt9MkckqelcJEuh()
			' The key size in bits is divided by 8 with integer division. For example, 2048 gives
			' 256 bytes, and any remainder bits are dropped.
			Me.ModulusLength = dwKeySize \ 8
		End Sub

		''' <summary>
		''' ModulusLength is not changed here. It keeps the constructor's value, and both
		''' EncryptData and DecryptData check block sizes against it. The key imported here should
		''' therefore match the size given to the constructor.
		''' </summary>
		Public Overrides Sub ImportParameters(ByVal parameters As RSAParameters)
			ModulusValue = New BigNumber(parameters.Modulus)
			PublicExponent = New BigNumber(parameters.Exponent)
			' Private parts that are absent stay Nothing. After a public-only import,
			' PrivateExponent is Nothing and DecryptData refuses to run.
			PrimeP = If(parameters.P IsNot Nothing, New BigNumber(parameters.P), Nothing)
			PrimeQ = If(parameters.Q IsNot Nothing, New BigNumber(parameters.Q), Nothing)
			ExponentP = If(parameters.DP IsNot Nothing, New BigNumber(parameters.DP), Nothing)
			ExponentQ = If(parameters.DQ IsNot Nothing, New BigNumber(parameters.DQ), Nothing)
			Coefficient = If(parameters.InverseQ IsNot Nothing, New BigNumber(parameters.InverseQ), Nothing)
			PrivateExponent = If(parameters.D IsNot Nothing, New BigNumber(parameters.D), Nothing)
		End Sub

		Public Overrides Function ExportParameters(ByVal includePrivateParameters As Boolean) As RSAParameters
			Dim result = New RSAParameters()

			result.Modulus = DirectCast(p9w12v9LQjtTOrlIE3p(ModulusValue), Byte())
			result.Exponent = DirectCast(p9w12v9LQjtTOrlIE3p(PublicExponent), Byte())

			If includePrivateParameters Then
				result.P = DirectCast(p9w12v9LQjtTOrlIE3p(PrimeP), Byte())
				result.Q = DirectCast(p9w12v9LQjtTOrlIE3p(PrimeQ), Byte())
				result.DP = DirectCast(p9w12v9LQjtTOrlIE3p(ExponentP), Byte())
				result.DQ = DirectCast(p9w12v9LQjtTOrlIE3p(ExponentQ), Byte())
				result.InverseQ = DirectCast(p9w12v9LQjtTOrlIE3p(Coefficient), Byte())
				result.D = DirectCast(p9w12v9LQjtTOrlIE3p(PrivateExponent), Byte())
			End If

			Return result
		End Function

		''' <summary>
		''' This is a raw block operation. The input is turned into a number as given, with no
		''' padding step in this method. It must be exactly ModulusLength bytes long, and a key must
		''' already be imported.
		''' </summary>
		Public Function EncryptData(ByVal rgb() As Byte) As Byte()
			If rgb.Length <> Me.ModulusLength Then Throw New ArgumentException(StringResources.Strings2.xuCtsHmOK(10872))
			If ModulusValue Is Nothing Then Throw New ArgumentException(CStr(LCWmJj9VdGLVXaGhwm5(10944)))
			' The block read as a number must be smaller than the modulus, or it is rejected
			' below.
			Dim rgbN = New BigNumber(rgb)
			If iPipY99u9t9V0bklPtf(rgbN, ModulusValue) Then Throw New ArgumentException(CStr(LCWmJj9VdGLVXaGhwm5(10970)))
			Dim x() As Byte = DirectCast(p9w12v9LQjtTOrlIE3p(u1hbgw9S34DgOejhSQO(rgbN, PublicExponent, ModulusValue)), Byte())
			Return qwUbKd6BYI(x, Me.ModulusLength)
		End Function

		''' <summary>
		''' This requires an imported private exponent. Input must be exactly ModulusLength bytes,
		''' the same as for EncryptData.
		''' </summary>
		Public Function DecryptData(ByVal rgb() As Byte) As Byte()
			If rgb.Length <> Me.ModulusLength Then Throw New ArgumentException(CStr(LCWmJj9VdGLVXaGhwm5(10872)))
			If PrivateExponent Is Nothing Then Throw New ArgumentException(CStr(LCWmJj9VdGLVXaGhwm5(11016)))
			Dim rgbN = New BigNumber(rgb)

			' A value equal to or above the modulus is rejected, since it cannot be a result of
			' encryption under this key.
			If rgbN >= ModulusValue Then Throw New ArgumentException(StringResources.Strings2.xuCtsHmOK(10970))

			Dim x() As Byte = DirectCast(p9w12v9LQjtTOrlIE3p(u1hbgw9S34DgOejhSQO(rgbN, PrivateExponent, ModulusValue)), Byte())
			Return qwUbKd6BYI(x, Me.ModulusLength)
		End Function

	End Class


End Class
End Namespace
