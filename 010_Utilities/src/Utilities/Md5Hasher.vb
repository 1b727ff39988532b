Namespace Utilities
''' <summary>
''' Pure-arithmetic MD5 that keeps 32-bit words in signed Longs, returning uppercase hex or "" on
''' failure.
''' </summary>
Public Class Md5Hasher

  '////////////////////// Constants for MD5Transform routine.

  Private Const BlockSize As Long = 64
  Private Const Shift11 As Long = 7
  Private Const Shift12 As Long = 12
  Private Const Shift13 As Long = 17
  Private Const Shift14 As Long = 22

  Private Const Shift21 As Long = 5
  Private Const Shift22 As Long = 9
  Private Const Shift23 As Long = 14
  Private Const Shift24 As Long = 20

  Private Const Shift31 As Long = 4
  Private Const Shift32 As Long = 11
  Private Const Shift33 As Long = 16
  Private Const Shift34 As Long = 23

  Private Const Shift41 As Long = 6
  Private Const Shift42 As Long = 10
  Private Const Shift43 As Long = 15
  Private Const Shift44 As Long = 21

  ' 2^32 Required to keep numbers in respective integer ranges
  Private Const TwoPower32 As Long = 4294967296

  ' ***********************************************************************

  ' <summary>Coomputes MD5 hash from a String<summary>
  ' <param name="value">String to compute hash from.</param>
  ' <returns>32-character hexadecimal hash string</returns>
  Public Function ComputeHash(ByVal value As String) As String
    Dim bytes() As Byte = {}

    ' Convert the string to byte array
    If (Not String.IsNullOrEmpty(value)) Then
      ' An empty string hashes the same as Nothing, as zero bytes. Otherwise each character
      ' becomes two UTF-16 little-endian bytes.
      bytes = System.Text.Encoding.Unicode.GetBytes(value)
    End If

    Return ComputeHash(bytes)
  End Function

  ' <summary>Coomputes MD5 hash from a byte array</summary>
  ' <param name="value">Byte array to compute hash from.</param>
  ' <returns>32-character hexadecimal hash string</returns>
  Public Function ComputeHash(ByVal bytes() As Byte) As String
    ' Nothing is treated as an empty array, so the digest of the empty message is returned.
    If (bytes Is Nothing) Then
      ReDim bytes(-1)
    End If

    Return ComputeDigest(bytes)
  End Function

  Private Function ComputeDigest(ByVal bytes() As Byte) As String
    ' Any exception yields "" instead of propagating.
    Try

      Dim offset As Long

      ' Byte array representation of converted message - a multiple of 64 bytes
      Dim block(63) As Byte

      Dim chunkCount As Long                 ' Number of 64-byte chunks in the byte array
      Dim index As Long ' Loop index variables
      Dim remainder As Long          ' Length of remainder

      '////////////////////// Done with variables

      ' Break the array into 64-byte chunks - convert each chunk into 4-byte integers

      ' Count the number of chunks required = bytes / 64
      Dim state(3) As Long
      Dim digestBytes(3) As Byte

      ' The bit length is written to only four bytes (56-59), so it must stay below 2^31;
      ' 268435455 * 8 = 2147483640 still fits. The OverflowException is caught below and yields
      ' "".
      If (bytes.Length >= 268435455) Then
        Throw New System.OverflowException
      End If


      ' Whole blocks only, e.g. 130 bytes gives 2 chunks and a remainder of 2.
      chunkCount = (bytes.Length \ BlockSize)


      ' Assign initial hash values in little-endian order

      state(0) = 1732584193
      ' Each 32-bit word is held as its signed value in a Long, so words with the top bit set are
      ' negative.
      state(1) = -271733879
      state(2) = -1732584194
      state(3) = 271733878

      ' Repeat for each 64-byte chunk
      offset = 0
      For index = 0 To chunkCount - 1
        ' Copy a chunk into a 64-byte array
        TransformBlock(state, bytes, offset)
        ' TransformBlock takes offset ByVal, so the caller has to advance it.
        offset = offset + BlockSize
      Next index

      ' Get the remaining bytes (<64)
      remainder = bytes.Length Mod BlockSize

      ' This is the start of the partial tail, which is copied into block.
      offset = (chunkCount * BlockSize)

      ' Transfer the remaining bytes into our 64-byte array
      For index = 0 To remainder - 1
        block(index) = bytes(offset + index)
      Next index

      'Add the one bit Windows way
      block(remainder) = &H80S
      ' Gotta add some zero padding
      For index = remainder + 1 To BlockSize - 1
        block(index) = 0
      Next index

      ' We have to add another entire chunk if remainder >= 56
      If (remainder >= 56) Then
        ' A remainder of 56 or more leaves no room for the 8-byte length after the 0x80 byte (e.g.
        ' remainder 60 puts 0x80 at index 60), so this block is hashed and a zeroed block carries
        ' the length.
        TransformBlock(state, block, 0)
        For index = 0 To BlockSize - 1
          block(index) = 0
        Next index
      End If

      ' Add the total number of bits
      ' To convert to bits, bytes *= 8
      offset = bytes.Length * 8

      ' Transfer last 8 bytes (before padded area)
      block(56) = offset And &HFFL
      ' The length goes in little-endian order, e.g. 10 bytes = 80 bits gives block(56) = 80 and
      ' 57-59 = 0. Bytes 60-63 stay zero because of the size limit above.
      block(57) = (offset \ &H100) And &HFFL
      block(58) = (offset \ &H10000) And &HFFL
      block(59) = (offset \ &H1000000) And &HFFL

      ' Compute the last integer
      TransformBlock(state, block, 0)

      ' Convert the integers into a string, little endian order
      Dim result As String = ""
      Dim hexPart As String
      Dim byteIndex As Integer

      For index = 0 To 3
        ' The bytes are passed in reverse so that digestBytes(0) is the low byte and each word is
        ' emitted little-endian.
        LongToBytes(state(index), digestBytes(3), digestBytes(2), digestBytes(1), digestBytes(0))

        ' Convert the byte to an aa character
        For byteIndex = 0 To 3
          ' Hex returns a single digit for values below 16, so these bytes take a separate path.
          If (digestBytes(byteIndex) < 16) Then
            hexPart = EmbeddedResources.ReadLengthPrefixedString(6591) & Hex(digestBytes(byteIndex))
          Else
            hexPart = Hex(digestBytes(byteIndex))
          End If
          result = result & hexPart
        Next byteIndex
      Next index

      Return result

    Catch
    End Try
    Return ""
  End Function

  ' ***********************************************************************

  Private Sub TransformBlock(ByRef state() As Long, ByVal buffer() As Byte, ByVal offset As Long)
    ' Mixes the 64 bytes at offset into state. buffer must hold at least offset + 64 bytes.
    Dim a As Long
    Dim b As Long
    Dim c As Long
    Dim d As Long

    ' Take the offset into account
    Dim words(15) As Long
    Dim wordIndex As Integer

    ' Assign initial hash values in little-endian order
    a = state(0)
    b = state(1)
    c = state(2)
    d = state(3)

    ' Convert 64-byte chunks into sixteen 4-byte integers in little-endian order
    For wordIndex = 0 To 15
      ' The first byte of each group of 4 is the low byte of the word.
      words(wordIndex) = BytesToLong(buffer(offset + 3), buffer(offset + 2), buffer(offset + 1), buffer(offset))

      offset = offset + 4
    Next wordIndex

    ' Round 1
    a = StepF(a, b, c, d, words(0), Shift11, &HD76AA478)
    d = StepF(d, a, b, c, words(1), Shift12, &HE8C7B756)
    c = StepF(c, d, a, b, words(2), Shift13, &H242070DB)
    b = StepF(b, c, d, a, words(3), Shift14, &HC1BDCEEE)
    a = StepF(a, b, c, d, words(4), Shift11, &HF57C0FAF)
    d = StepF(d, a, b, c, words(5), Shift12, &H4787C62A)
    c = StepF(c, d, a, b, words(6), Shift13, &HA8304613)
    b = StepF(b, c, d, a, words(7), Shift14, &HFD469501)
    a = StepF(a, b, c, d, words(8), Shift11, &H698098D8)
    d = StepF(d, a, b, c, words(9), Shift12, &H8B44F7AF)
    c = StepF(c, d, a, b, words(10), Shift13, &HFFFF5BB1)
    b = StepF(b, c, d, a, words(11), Shift14, &H895CD7BE)
    a = StepF(a, b, c, d, words(12), Shift11, &H6B901122)
    d = StepF(d, a, b, c, words(13), Shift12, &HFD987193)
    c = StepF(c, d, a, b, words(14), Shift13, &HA679438E)
    b = StepF(b, c, d, a, words(15), Shift14, &H49B40821)

    ' Round 2
    a = StepG(a, b, c, d, words(1), Shift21, &HF61E2562)
    d = StepG(d, a, b, c, words(6), Shift22, &HC040B340)
    c = StepG(c, d, a, b, words(11), Shift23, &H265E5A51)
    b = StepG(b, c, d, a, words(0), Shift24, &HE9B6C7AA)
    a = StepG(a, b, c, d, words(5), Shift21, &HD62F105D)
    d = StepG(d, a, b, c, words(10), Shift22, &H2441453)
    c = StepG(c, d, a, b, words(15), Shift23, &HD8A1E681)
    b = StepG(b, c, d, a, words(4), Shift24, &HE7D3FBC8)
    a = StepG(a, b, c, d, words(9), Shift21, &H21E1CDE6)
    d = StepG(d, a, b, c, words(14), Shift22, &HC33707D6)
    c = StepG(c, d, a, b, words(3), Shift23, &HF4D50D87)
    b = StepG(b, c, d, a, words(8), Shift24, &H455A14ED)
    a = StepG(a, b, c, d, words(13), Shift21, &HA9E3E905)
    d = StepG(d, a, b, c, words(2), Shift22, &HFCEFA3F8)
    c = StepG(c, d, a, b, words(7), Shift23, &H676F02D9)
    b = StepG(b, c, d, a, words(12), Shift24, &H8D2A4C8A)

    ' Round 3
    a = StepH(a, b, c, d, words(5), Shift31, &HFFFA3942)
    d = StepH(d, a, b, c, words(8), Shift32, &H8771F681)
    c = StepH(c, d, a, b, words(11), Shift33, &H6D9D6122)
    b = StepH(b, c, d, a, words(14), Shift34, &HFDE5380C)
    a = StepH(a, b, c, d, words(1), Shift31, &HA4BEEA44)
    d = StepH(d, a, b, c, words(4), Shift32, &H4BDECFA9)
    c = StepH(c, d, a, b, words(7), Shift33, &HF6BB4B60)
    b = StepH(b, c, d, a, words(10), Shift34, &HBEBFBC70)
    a = StepH(a, b, c, d, words(13), Shift31, &H289B7EC6)
    d = StepH(d, a, b, c, words(0), Shift32, &HEAA127FA)
    c = StepH(c, d, a, b, words(3), Shift33, &HD4EF3085)
    b = StepH(b, c, d, a, words(6), Shift34, &H4881D05)
    a = StepH(a, b, c, d, words(9), Shift31, &HD9D4D039)
    d = StepH(d, a, b, c, words(12), Shift32, &HE6DB99E5)
    c = StepH(c, d, a, b, words(15), Shift33, &H1FA27CF8)
    b = StepH(b, c, d, a, words(2), Shift34, &HC4AC5665)

    ' Round 4
    a = StepI(a, b, c, d, words(0), Shift41, &HF4292244)
    d = StepI(d, a, b, c, words(7), Shift42, &H432AFF97)
    c = StepI(c, d, a, b, words(14), Shift43, &HAB9423A7)
    b = StepI(b, c, d, a, words(5), Shift44, &HFC93A039)
    a = StepI(a, b, c, d, words(12), Shift41, &H655B59C3)
    d = StepI(d, a, b, c, words(3), Shift42, &H8F0CCC92)
    c = StepI(c, d, a, b, words(10), Shift43, &HFFEFF47D)
    b = StepI(b, c, d, a, words(1), Shift44, &H85845DD1)
    a = StepI(a, b, c, d, words(8), Shift41, &H6FA87E4F)
    d = StepI(d, a, b, c, words(15), Shift42, &HFE2CE6E0)
    c = StepI(c, d, a, b, words(6), Shift43, &HA3014314)
    b = StepI(b, c, d, a, words(13), Shift44, &H4E0811A1)
    a = StepI(a, b, c, d, words(4), Shift41, &HF7537E82)
    d = StepI(d, a, b, c, words(11), Shift42, &HBD3AF235)
    c = StepI(c, d, a, b, words(2), Shift43, &H2AD7D2BB)
    b = StepI(b, c, d, a, words(9), Shift44, &HEB86D391)

    ' Then perform the following additions. (That is increment each
    ' of the fout registers by the value it had before this block
    ' was started.)
    state(0) = AddUnsigned(state(0), a)
    state(1) = AddUnsigned(state(1), b)
    state(2) = AddUnsigned(state(2), c)
    state(3) = AddUnsigned(state(3), d)
  End Sub

  ''' <summary>
  ''' Computes b + rotl(a + mixed + x + constant, shift), with every addition wrapped to 32 bits.
  ''' </summary>
  Private Function CommonStep(ByVal mixed As Long, ByVal a As Long, ByVal b As Long, ByVal x As Long, ByVal shift As Integer, ByVal constant As Long) As Long
    Dim sum As Long
    sum = AddUnsigned(a, mixed)
    sum = AddUnsigned(sum, x)
    sum = AddUnsigned(sum, constant)
    sum = RotateLeft(sum, shift)
    Return AddUnsigned(sum, b)
  End Function

  Private Function StepF(ByVal a As Long, ByVal b As Long, ByVal c As Long, ByVal d As Long, ByVal x As Long, ByVal shift As Integer, ByVal constant As Long) As Long
    Dim mixed As Long
    Dim other As Long
    mixed = b And c
    other = (Not b) And d
    mixed = (mixed Or other)
    Return CommonStep(mixed, a, b, x, shift, constant)
  End Function

  Private Function StepG(ByVal a As Long, ByVal b As Long, ByVal c As Long, ByVal d As Long, ByVal x As Long, ByVal shift As Integer, ByVal constant As Long) As Long
    Dim mixed As Long
    Dim other As Long
    mixed = b And d
    other = c And (Not d)
    mixed = (mixed Or other)
    Return CommonStep(mixed, a, b, x, shift, constant)
  End Function

  Private Function StepH(ByVal a As Long, ByVal b As Long, ByVal c As Long, ByVal d As Long, ByVal x As Long, ByVal shift As Integer, ByVal constant As Long) As Long
    Dim mixed As Long
    mixed = ((b Xor c) Xor d)
    Return CommonStep(mixed, a, b, x, shift, constant)
  End Function

  Private Function StepI(ByVal a As Long, ByVal b As Long, ByVal c As Long, ByVal d As Long, ByVal x As Long, ByVal shift As Integer, ByVal constant As Long) As Long
    Dim mixed As Long
    mixed = b Or (Not d)
    mixed = c Xor mixed
    Return CommonStep(mixed, a, b, x, shift, constant)
  End Function

  Private Function RotateLeft(ByVal value As Long, ByVal shift As Integer) As Long
    Dim counter As Integer
    Dim shifted As Long
    Dim rotated As Long

    rotated = value
    For counter = 1 To shift
      ' Only the low 30 bits are doubled, so the product never passes bit 31. Bit 30 moves to the
      ' sign bit and bit 31 wraps to bit 0. A shift of 0 returns value unchanged.
      shifted = (rotated And &H3FFFFFFFL) * 2
      If (rotated And &H40000000) <> 0 Then shifted = shifted Or &H80000000
      If (rotated And &H80000000) <> 0 Then shifted = shifted Or 1
      rotated = shifted
    Next

    Return rotated
  End Function

  Private Function BytesToLong(ByVal highByte As Byte, ByVal byte2 As Byte, ByVal byte1 As Byte, ByVal lowByte As Byte) As Long
    Dim result As Long

    ' highByte is masked to 7 bits so the multiplication stays below 2^31. Its top bit is set
    ' separately below.
    result = (((((highByte And &H7F) * &H1000000) Or (byte2 * &H10000)) Or (byte1 * &H100)) Or lowByte)

    ' Because the the high bit can't be shifted into the sign bit 
    ' with multiplication, do it manually 
    If (highByte And &H80) <> 0 Then result = result Or &H80000000

    Return result
  End Function

  ' ***********************************************************************

  Private Sub LongToBytes(ByVal value As Long, ByRef highByte As Byte, ByRef byte2 As Byte, ByRef byte1 As Byte, ByRef lowByte As Byte)
    ' Yes, boys, we have to do it the slow way 
    highByte = ((value And &HFF000000) \ &H1000000) And 255L
    ' Each field is masked to 0-255 so the Byte assignments cannot overflow, even for negative
    ' values.
    byte2 = (value And &HFF0000) \ &H10000 And 255L
    byte1 = (value And &HFF00&) \ &H100 And 255L
    lowByte = (value And &HFF&) And 255L
  End Sub

  ' ***********************************************************************

  Private Function AddUnsigned(ByVal first As Long, ByVal second As Long) As Long
    Dim sum As Long
    ' Both operands are moved into the range 0..2^32-1 as Doubles, so the sum cannot overflow.
    sum = ToUnsigned(first) + ToUnsigned(second)
    ' Subtracts 2^32 to wrap the sum, e.g. 4294967295 + 2 = 4294967297 becomes 1. An exact 2^32 is
    ' brought to 0 by ToSigned.
    If (sum > TwoPower32) Then sum = sum - TwoPower32
    Return ToSigned(sum)
  End Function

  Private Function ToSigned(ByVal value As Double) As Long
    ' IIf evaluates both branches and returns Object, and the result is converted to Long, e.g.
    ' 3000000000 becomes -1294967296.
    Return IIf(value <= 2147483647, value, value - TwoPower32)
  End Function

  Private Function ToUnsigned(ByVal value As Long) As Double
    ' Maps negative signed words to their unsigned value, e.g. -1 becomes 4294967295.
    Return IIf(value < 0, value + TwoPower32, value)
  End Function
End Class
End Namespace
