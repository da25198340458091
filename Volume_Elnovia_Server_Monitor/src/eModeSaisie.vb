''' <summary>
''' Defines five Byte-backed modes, numbered 0 (Inactive) through 4 (Duplication).
''' </summary>
Public Enum eModeSaisie As Byte
	Inactive = 0
	Consultation = 1
	Creation = 2
	Modification = 3
	Duplication = 4
End Enum
