Namespace Banking.Dtaus

	Public Enum DtausCurrency
		DM
		Euro
	End Enum

	Public Enum DtausTransferType
		''' <summary>
		''' No transfer type chosen yet
		''' </summary>
		Invalid = -1
		''' <summary>
		''' Lastschrift - Einzugsermächtigungsverfahren
		''' </summary>
		LastschriftEinzugsermaechtigungsVerfahren
		''' <summary>
		''' Überweisung - Gutschrift
		''' </summary>
		UeberweisungsGutschrift
	End Enum

	''' <summary>
	''' The values are single bits, so record kinds combine. Example: AHeader Or EFooter = 5.
	''' </summary>
	<Flags()> _
	Public Enum DtausRecords
		None = 0
		AHeader = 1
		CTransfer = 2
		EFooter = 4
	End Enum

End Namespace
