/*
 * Declares two contracts: an internal transport that moves whole strings to and from a device, and
 * the public reader contract that callers program against. In the reader contract, each tag
 * operation that takes continuously and break flags has its own Cancel method. Results come back
 * through per-tag events, completion events and queues that are drained one tag at a time.
 */
using System;

namespace UHFdevices
{
	// ##############################################################
	// interfaces
	// ##############################################################
	internal interface ICommunicationInterface
	{
		/// <summary>
		/// Both directions carry plain strings, and the discard methods clear the input and output
		/// sides separately.
		/// </summary>
		void send(string _outputBuffer);
		string read();
		void setnewline(string newlinestring);
		void discardInBuffer();
		void discardOutBuffer();
		void CloseConnection();
	}

	public interface IUHFReader
	{
		event EventHandler TagBlockLockStateChangedEvent;
		event EventHandler TagBlockLockStateChangeCompletedEvent;
		event EventHandler EPCReadEvent;
		event EventHandler EPCReadInventoryCompletedEvent;
		event EventHandler EPCReadCompletedEvent;
		event EventHandler DataReadEvent;
		event EventHandler DataReadInventoryCompletedEvent;
		event EventHandler ReadDataCompletedEvent;
		event EventHandler DataWrittenEvent;
		event EventHandler WriteDataCompletedEvent;
		event EventHandler TagKilledEvent;
		event EventHandler KillTagCompletedEvent;
		/// <summary>
		/// This is the only event with its own delegate type, so it carries AsyncExceptionEventArgs
		/// rather than plain EventArgs.
		/// </summary>
		event AsyncExceptionEventHandler AsynchronousExceptionEvent;

		void SetTagReporting(bool on);
		void OptimizeReaderParameterSettings(bool on);
		void SetExpectedTagCount(int count);
		void SetAccessPasswordToUse(string password);
		void ActivateRSSIMeasurement(bool on);
		void SetMask(SelectionMask mask);

		string GetCOMPort();
		string GetIPAddress();
		int GetTCPPort();
		int GetBaudRate();
		ReaderType GetReaderType();
		bool IsIPBased();
		bool IsSerialBased();
		int GetNumberInputPins();
		int GetNumberOutputPins();

		/// <summary>
		/// Each parameterless overload in this group queries a value, and the overload taking an
		/// argument accepts a new setting while still returning a value of the same type.
		/// </summary>
		bool RFFieldEnabled();
		bool RFFieldEnabled(bool setting);
		int RFPower();
		int RFPower(int powerSetting);
		bool IsBusy();
		int AntennaSelected();
		int AntennaSelected(int setting);
		void SetOutputPinHigh(int pinNo, bool isHigh);
		bool GetInputPinIsHigh(int pinNo);
		string GetTagHandle();

		void ReaderDirectSend(string toSend);
		string ReaderDirectRead();
		void Close();
		void Dispose();

		void SetTagBlockLockState(string blockToLock, int mode, bool continuously, bool breakAtLock);
		void CancelContinuousSetTagBlockLockState();
		void EPCRead(bool continuously, bool breakAtRead);
		void CancelContinuousEPCInventory();
		void ReadDataFromTag(string blockToRead, int offset, int numberBlocks, bool continuously, bool breakAtRead);
		void CancelContinuousReadData();

		/// <summary>
		/// Tag results sit in four separate queues: read, locked, killed and written. Each queue is
		/// drained by its Fetch method and cleared by its matching Empty method.
		/// </summary>
		RfidTag FetchNextTagRead();
		void EmptyReadTagQueue();
		RfidTag FetchNextTagLocked();
		void EmptyLockedTagQueue();
		RfidTag FetchNextTagKilled();
		void EmptyKilledTagQueue();
		RfidTag FetchNextTagWritten();
		void EmptyWrittenTagQueue();

		void WriteDataOnTag(string blockToWrite, string dataToWrite, int offset, bool continuously, bool breakAtWrite);
		void CancelContinuousWriteData();
		void KillTag(string killPasswd, bool continuously, bool breakAtKill);
		void CancelContinuousKillTag();
	}
}
