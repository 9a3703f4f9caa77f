' Names the command kinds a packet can carry; Unknown is 0.
Option Explicit On
Option Strict On

Public Class CommandPacket
  Public Enum Commands
    Unknown
    Read
    Edit
    MeterPacketHi
    MeterPacketHiMed
    MeterPacketHiLow
    ProtoEcho
    ModelName
  End Enum

End Class
