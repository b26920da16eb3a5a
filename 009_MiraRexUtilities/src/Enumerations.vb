''' <summary>
''' Represents the duplex settings that may be supported in a particular printing scenario.
''' </summary>
Public Enum DuplexSetting
	''' <summary>
	''' The simplex mode is being used, i.e. the printer prints on one side only of each piece
	''' of paper.
	''' </summary>
	Simplex
	''' <summary>
	''' The document is printed as a duplex (two-sided) document in portrait mode.
	''' </summary>
	DuplexPortraitLongEdge
	''' <summary>
	''' The document is printed as a duplex (two-sided) document in landscape mode.
	''' </summary>
	DuplexLandscapeShortEdge
End Enum

''' <summary>
''' Enumerates units by which file sizes are measured.
''' </summary>
Public Enum FileSizeUnit As Integer
	''' <summary>
	''' One Byte, the elementary unit of data.<para/>
	''' </summary>
	Bytes
	''' <summary>
	''' KBytes, or kilobytes: 1,024 Byte.<para/>
	''' </summary>
	KBytes
	''' <summary>
	''' MBytes, or megabytes: 1,024 kByte.<para/>
	''' </summary>
	MBytes
	''' <summary>
	''' GBytes, or gigabytes: 1,024 MByte.<para/>
	''' </summary>
	GBytes
	''' <summary>
	''' TBytes, or terabytes: 1,024 GByte.<para/>
	''' </summary>
	TBytes
	''' <summary>
	''' PBytes, or petabytes: 1,024 TByte.<para/>
	''' </summary>
	PBytes
End Enum
