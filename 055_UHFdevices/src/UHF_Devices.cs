/*
 * Declares the shared types of the reader API: the delegate for the asynchronous exception event,
 * and enums for error codes, connection kinds, reader models, tag makers and tag chip types.
 */
using System.IO.Ports;

namespace UHFdevices
{
	// ##############################################################
	// delegates
	// ##############################################################
	public delegate void AsyncExceptionEventHandler(object sender, AsyncExceptionEventArgs ae);

	// ##############################################################
	// enums
	// ##############################################################
	public enum ErrorTypes
	{
		/// <summary>
		/// Enum members carry implicit values counting up from zero, so inserting or reordering
		/// members changes their numeric values.
		/// </summary>
		BOF,
		CCE,
		CRT,
		DNS,
		EDX,
		EHX,
		NCM,
		NOR,
		NOS,
		NRF,
		NSS,
		PLE,
		SRT,
		UCO,
		UER,
		UPA,
		URE,
		WDL,
		ACE,
		CER,
		FLE,
		HBE,
		PRE,
		RXE,
		TCE,
		TMT,
		TOE,
		TOR
	}

	public enum InterfaceType
	{
		COMPort,
		IPBased
	}

	public enum ReaderType
	{
		DeskID_UHF,
		PulsarMR
	}

	public enum TagManufacturer
	{
		Impinj,
		TI,
		Alien,
		Intelleflex,
		Atmel,
		ST,
		EP,
		Motorola,
		Sentech,
		EM,
		Renesas,
		MStar,
		Tyco,
		Quanray,
		Fujitsu,
		LSIS,
		CAEN,
		PE
	}

	public enum TagType
	{
		UCodeG2XM,
		UCodeG2XL,
		UCodeHSL,
		UCodeEPCGen2,
		Monza,
		Monaco64,
		MonzaID,
		Higgs2,
		Higgs3,
		PE3001,
		unknown
	}
}
