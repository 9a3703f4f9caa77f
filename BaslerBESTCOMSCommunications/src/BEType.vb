Option Explicit On
Option Strict On

Imports BP = Basler.Communication.BinaryProtocol

''' <summary>
''' The value types Comm names for ConvertBP, each joined to the BinaryProtocol type that ConvertBP
''' encodes. There is no 24-bit type there, so Int24 goes as a 32-bit number; a software revision
''' is text.
''' </summary>
Public Enum BEType
  Boolean_00 = BP.BEType.UINT8
  Int16_01 = BP.BEType.INT16
  Uint08_02 = BP.BEType.UINT8
  Uint32_03 = BP.BEType.UINT32
  Float_04 = BP.BEType.FLOAT
  Int24_05 = BP.BEType.INT32
  String_06 = BP.BEType.STRING
  Byte_07 = BP.BEType.BYTE_ARRAY
  Version_8 = BP.BEType.STRING
  Double_27 = BP.BEType.DOUBLE
End Enum
