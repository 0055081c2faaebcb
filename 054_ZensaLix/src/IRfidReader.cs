namespace ZensaLix
{
    using System;

    // interface that defines all commands, the readers can understand

    /// <summary>
    /// Defines the <see cref="ZensaLix.IRfidReader" />.
    /// </summary>
    public interface IRfidReader
    {
        #region Events

        /// <summary>
        /// Defines the InventoryCompletedEvent.
        /// </summary>
        event EventHandler InventoryCompletedEvent;

        /// <summary>
        /// Defines the TagIdReadEvent.
        /// </summary>
        event EventHandler TagIdReadEvent;

        /// <summary>
        /// Defines the TagIdReadCompletedEvent.
        /// </summary>
        event EventHandler TagIdReadCompletedEvent;

        /// <summary>
        /// Defines the BlockLockedEvent.
        /// </summary>
        event EventHandler BlockLockedEvent;

        /// <summary>
        /// Defines the BlockLockCompletedEvent.
        /// </summary>
        event EventHandler BlockLockCompletedEvent;

        /// <summary>
        /// Defines the ReadBlockEvent.
        /// </summary>
        event EventHandler ReadBlockEvent;

        /// <summary>
        /// Defines the ReadBlockCompletedEvent.
        /// </summary>
        event EventHandler ReadBlockCompletedEvent;

        /// <summary>
        /// Defines the WriteBlockEvent.
        /// </summary>
        event EventHandler WriteBlockEvent;

        /// <summary>
        /// Defines the WriteBlockCompletedEvent.
        /// </summary>
        event EventHandler WriteBlockCompletedEvent;

        /// <summary>
        /// Defines the WriteAfiEvent.
        /// </summary>
        event EventHandler WriteAfiEvent;

        /// <summary>
        /// Defines the WriteAfiCompletedEvent.
        /// </summary>
        event EventHandler WriteAfiCompletedEvent;

        /// <summary>
        /// Defines the LockAfiEvent.
        /// </summary>
        event EventHandler LockAfiEvent;

        /// <summary>
        /// Defines the LockAfiCompletedEvent.
        /// </summary>
        event EventHandler LockAfiCompletedEvent;

        /// <summary>
        /// Defines the AsynchronousExceptionEvent.
        /// </summary>
        event EventHandler AsynchronousExceptionEvent;

        #endregion

        #region Public Methods

        /// <summary>
        /// The Debug.
        /// </summary>
        /// <param name="enabled">The enabled<see cref="bool"/>.</param>
        void Debug(bool enabled);

        /// <summary>
        /// The AsyncronousException.
        /// </summary>
        /// <returns>The <see cref="Exception"/>.</returns>
        Exception AsyncronousException();

        /// <summary>
        /// The ReaderSerialNumber.
        /// </summary>
        /// <returns>The <see cref="string"/>.</returns>
        string ReaderSerialNumber();

        /// <summary>
        /// The RFFieldEnabled.
        /// </summary>
        /// <returns>The <see cref="bool"/>.</returns>
        bool RFFieldEnabled();

        /// <summary>
        /// The RFFieldEnabled.
        /// </summary>
        /// <param name="setting">The setting<see cref="bool"/>.</param>
        /// <returns>The <see cref="bool"/>.</returns>
        bool RFFieldEnabled(bool setting);

        /// <summary>
        /// The IsBusy.
        /// </summary>
        /// <returns>The <see cref="bool"/>.</returns>
        bool IsBusy();

        /// <summary>
        /// The AntennaSelected.
        /// </summary>
        /// <returns>The <see cref="int"/>.</returns>
        int AntennaSelected();

        /// <summary>
        /// The AntennaSelected.
        /// </summary>
        /// <param name="setting">The setting<see cref="int"/>.</param>
        /// <returns>The <see cref="int"/>.</returns>
        int AntennaSelected(int setting);

        /// <summary>
        /// The TagTypeSupported.
        /// </summary>
        /// <param name="tagType">The tagType<see cref="TagType"/>.</param>
        /// <returns>The <see cref="bool"/>.</returns>
        bool TagTypeSupported(TagType tagType);

        /// <summary>
        /// The SetOutputPinHigh.
        /// </summary>
        /// <param name="pinNo">The pinNo<see cref="int"/>.</param>
        /// <param name="isHigh">The isHigh<see cref="bool"/>.</param>
        void SetOutputPinHigh(int pinNo, bool isHigh);

        /// <summary>
        /// The GetInputPinIsHigh.
        /// </summary>
        /// <param name="pinNo">The pinNo<see cref="int"/>.</param>
        /// <returns>The <see cref="bool"/>.</returns>
        bool GetInputPinIsHigh(int pinNo);

        /// <summary>
        /// The ReaderDirectSend.
        /// </summary>
        /// <param name="toSend">The toSend<see cref="string"/>.</param>
        void ReaderDirectSend(string toSend);

        /// <summary>
        /// The ReaderDirectRead.
        /// </summary>
        /// <returns>The <see cref="string"/>.</returns>
        string ReaderDirectRead();

        /// <summary>
        /// The Close.
        /// </summary>
        void Close();

        /// <summary>
        /// The Dispose.
        /// </summary>
        void Dispose();

        /// <summary>
        /// The LockTagBlock.
        /// </summary>
        /// <param name="block">The block<see cref="int"/>.</param>
        /// <param name="tag">The tag<see cref="RfidTag"/>.</param>
        void LockTagBlock(int block, RfidTag tag);

        /// <summary>
        /// The LockTagBlock.
        /// </summary>
        /// <param name="block">The block<see cref="int"/>.</param>
        void LockTagBlock(int block);

        /// <summary>
        /// The LockTagBlocksContinuously.
        /// </summary>
        /// <param name="block">The block<see cref="int"/>.</param>
        void LockTagBlocksContinuously(int block);

        /// <summary>
        /// The CancelContinuousLockTagBlock.
        /// </summary>
        void CancelContinuousLockTagBlock();

        //read actions
        /// <summary>
        /// The ReadSingleTagId.
        /// </summary>
        /// <param name="tagType">The tagType<see cref="TagType"/>.</param>
        /// <param name="afi">The afi<see cref="byte"/>.</param>
        void ReadSingleTagId(TagType tagType, byte afi);

        /// <summary>
        /// The ReadSingleTagId.
        /// </summary>
        /// <param name="tagType">The tagType<see cref="TagType"/>.</param>
        void ReadSingleTagId(TagType tagType);

        /// <summary>
        /// The ReadTagIdsContinuously.
        /// </summary>
        /// <param name="tagType">The tagType<see cref="TagType"/>.</param>
        /// <param name="afi">The afi<see cref="byte"/>.</param>
        void ReadTagIdsContinuously(TagType tagType, byte afi);

        /// <summary>
        /// The ReadTagIdsContinuously.
        /// </summary>
        /// <param name="tagType">The tagType<see cref="TagType"/>.</param>
        void ReadTagIdsContinuously(TagType tagType);

        /// <summary>
        /// The ReadUniqueTagIds.
        /// </summary>
        /// <param name="tagType">The tagType<see cref="TagType"/>.</param>
        /// <param name="afi">The afi<see cref="byte"/>.</param>
        void ReadUniqueTagIds(TagType tagType, byte afi);

        /// <summary>
        /// The ReadUniqueTagIds.
        /// </summary>
        /// <param name="tagType">The tagType<see cref="TagType"/>.</param>
        void ReadUniqueTagIds(TagType tagType);

        /// <summary>
        /// The ReadUniqueTagIdsContinuously.
        /// </summary>
        /// <param name="tagType">The tagType<see cref="TagType"/>.</param>
        void ReadUniqueTagIdsContinuously(TagType tagType);

        /// <summary>
        /// The ReadUniqueTagIdsContinuously.
        /// </summary>
        /// <param name="tagType">The tagType<see cref="TagType"/>.</param>
        /// <param name="afi">The afi<see cref="byte"/>.</param>
        void ReadUniqueTagIdsContinuously(TagType tagType, byte afi);

        /// <summary>
        /// The ReadUniqueTagIdsRepeatedly.
        /// </summary>
        /// <param name="tagType">The tagType<see cref="TagType"/>.</param>
        /// <param name="afi">The afi<see cref="byte"/>.</param>
        void ReadUniqueTagIdsRepeatedly(TagType tagType, byte afi);

        /// <summary>
        /// The ReadUniqueTagIdsRepeatedly.
        /// </summary>
        /// <param name="tagType">The tagType<see cref="TagType"/>.</param>
        void ReadUniqueTagIdsRepeatedly(TagType tagType);

        /// <summary>
        /// The CancelContinuousTagIdRead.
        /// </summary>
        void CancelContinuousTagIdRead();

        /// <summary>
        /// The ReadDataFromTag.
        /// </summary>
        /// <param name="tag">The tag<see cref="RfidTag"/>.</param>
        /// <param name="startBlock">The startBlock<see cref="int"/>.</param>
        /// <param name="numberBlocks">The numberBlocks<see cref="int"/>.</param>
        void ReadDataFromTag(RfidTag tag, int startBlock, int numberBlocks);

        /// <summary>
        /// The ReadDataFromTag.
        /// </summary>
        /// <param name="startBlock">The startBlock<see cref="int"/>.</param>
        /// <param name="numberBlocks">The numberBlocks<see cref="int"/>.</param>
        void ReadDataFromTag(int startBlock, int numberBlocks);

        /// <summary>
        /// The ReadDataFromTag.
        /// </summary>
        /// <param name="tag">The tag<see cref="RfidTag"/>.</param>
        /// <param name="startBlock">The startBlock<see cref="int"/>.</param>
        /// <param name="numberBlocks">The numberBlocks<see cref="int"/>.</param>
        /// <param name="readBuffer">The readBuffer<see cref="byte[]"/>.</param>
        void ReadDataFromTag(RfidTag tag, int startBlock, int numberBlocks, byte[] readBuffer);

        /// <summary>
        /// The ReadDataFromTag.
        /// </summary>
        /// <param name="startBlock">The startBlock<see cref="int"/>.</param>
        /// <param name="numberBlocks">The numberBlocks<see cref="int"/>.</param>
        /// <param name="readBuffer">The readBuffer<see cref="byte[]"/>.</param>
        void ReadDataFromTag(int startBlock, int numberBlocks, byte[] readBuffer);

        /// <summary>
        /// The ReadDataFromTagsContinuously.
        /// </summary>
        /// <param name="startBlock">The startBlock<see cref="int"/>.</param>
        void ReadDataFromTagsContinuously(int startBlock);

        /// <summary>
        /// The CancelContinuousReadData.
        /// </summary>
        void CancelContinuousReadData();

        /// <summary>
        /// The FetchNextTag.
        /// </summary>
        /// <returns>The <see cref="RfidTag"/>.</returns>
        RfidTag FetchNextTag();

        /// <summary>
        /// The FetchNextBlock.
        /// </summary>
        /// <returns>The <see cref="string"/>.</returns>
        string FetchNextBlock();

        /// <summary>
        /// The EmptyTagQueue.
        /// </summary>
        void EmptyTagQueue();

        /// <summary>
        /// The EmptyBlockQueue.
        /// </summary>
        void EmptyBlockQueue();

        //write actions
        /// <summary>
        /// The WriteAfi.
        /// </summary>
        /// <param name="tag">The tag<see cref="RfidTag"/>.</param>
        /// <param name="afi">The afi<see cref="byte"/>.</param>
        void WriteAfi(RfidTag tag, byte afi);

        /// <summary>
        /// The WriteAfi.
        /// </summary>
        /// <param name="afi">The afi<see cref="byte"/>.</param>
        void WriteAfi(byte afi);

        /// <summary>
        /// The WriteAfiContinuously.
        /// </summary>
        /// <param name="afi">The afi<see cref="byte"/>.</param>
        void WriteAfiContinuously(byte afi);

        /// <summary>
        /// The CancelContinuousWriteAfi.
        /// </summary>
        void CancelContinuousWriteAfi();

        /// <summary>
        /// The LockAfi.
        /// </summary>
        /// <param name="tag">The tag<see cref="RfidTag"/>.</param>
        void LockAfi(RfidTag tag);

        /// <summary>
        /// The LockAfi.
        /// </summary>
        void LockAfi();

        /// <summary>
        /// The LockAfiContinuously.
        /// </summary>
        void LockAfiContinuously();

        /// <summary>
        /// The CancelContinuousLockAfi.
        /// </summary>
        void CancelContinuousLockAfi();

        /// <summary>
        /// The WriteDataOnTag.
        /// </summary>
        /// <param name="tag">The tag<see cref="RfidTag"/>.</param>
        /// <param name="data">The data<see cref="string"/>.</param>
        /// <param name="startBlock">The startBlock<see cref="int"/>.</param>
        void WriteDataOnTag(RfidTag tag, string data, int startBlock);

        /// <summary>
        /// The WriteDataOnTag.
        /// </summary>
        /// <param name="data">The data<see cref="string"/>.</param>
        /// <param name="startBlock">The startBlock<see cref="int"/>.</param>
        void WriteDataOnTag(string data, int startBlock);

        /// <summary>
        /// The WriteDataOnTag.
        /// </summary>
        /// <param name="tag">The tag<see cref="RfidTag"/>.</param>
        /// <param name="startBlock">The startBlock<see cref="int"/>.</param>
        /// <param name="writeBuffer">The writeBuffer<see cref="byte[]"/>.</param>
        void WriteDataOnTag(RfidTag tag, int startBlock, byte[] writeBuffer);

        /// <summary>
        /// The WriteDataOnTag.
        /// </summary>
        /// <param name="startBlock">The startBlock<see cref="int"/>.</param>
        /// <param name="writeBuffer">The writeBuffer<see cref="byte[]"/>.</param>
        void WriteDataOnTag(int startBlock, byte[] writeBuffer);

        /// <summary>
        /// The WriteDataOnTagsContinuously.
        /// </summary>
        /// <param name="data">The data<see cref="string"/>.</param>
        /// <param name="startBlock">The startBlock<see cref="int"/>.</param>
        /// <param name="tagType">The tagType<see cref="TagType"/>.</param>
        void WriteDataOnTagsContinuously(string data, int startBlock, TagType tagType);

        /// <summary>
        /// The CancelContinuousWriteData.
        /// </summary>
        void CancelContinuousWriteData();

        #endregion
    }
}
