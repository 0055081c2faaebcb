/*
 * Tests the DeskID_UHF driver against a UHF-kind RfidReaderSim holding one EPC Gen2 tag, with a
 * new simulator and driver for each test. Operations are started on the driver and their results
 * taken from separate queues for reads, writes and locks. Errors arrive either as thrown
 * exceptions or through AsynchronousExceptionEvent. The facts cover inventory with a mask,
 * continuous inventory, memory writes, password-protected locks, NSI bits in the PC word and a
 * refused kill.
 */
using System;
using RfidReaderSimulator;
using UHFdevices;
using Xunit;

namespace Rfid.Tests
{
    /// <summary>055's DeskID_UHF against the simulated EPC Gen2 reader.</summary>
    public class UhfReaderTests : IDisposable
    {
        /// <summary>
        /// EPC of the single tag; every inventory here must return it.
        /// </summary>
        const string Epc = "300833B2DDD9014000000001";
        readonly RfidReaderSim _sim = new RfidReaderSim(ReaderKind.Uhf, "SIM");
        static int _instances;
        readonly DeskID_UHF _reader;

        public UhfReaderTests()
        {
            _sim.UhfTags.Add(new UhfTag(Epc, "E2801105200030000000"));
            // the driver holds a named mutex per address for the whole process: each test takes its own loopback address
            string address = "127.0.0." + (10 + System.Threading.Interlocked.Increment(ref _instances));
            // The simulator listens on the same address, so the driver finds it there.
            _reader = new DeskID_UHF(address, _sim.ListenTcp(0, address), "ETSI");
        }

        public void Dispose()
        {
            _reader.Dispose();
            _sim.Dispose();
        }

        string ReadMemory(string bank, int offset, int words)
        {
            // Offset and length count in words, and the result is taken from the read queue.
            _reader.ReadDataFromTag(bank, offset, words, false, false);
            return _reader.FetchNextTagRead().UserMemory;
        }

        [Fact]
        public void Inventory_reads_the_EPC()
        {
            _reader.EPCRead(false, false);
            Assert.Equal(Epc, _reader.FetchNextTagRead().EPC);
        }

        [Fact]
        public void Inventory_uses_the_mask_that_was_set_though_another_exists()
        {
            // The mask matches the tag's leading EPC digits 3008, so the masked inventory still
            // finds it.
            var mask = new SelectionMask("EPC", "3008", 0);
            var other = new SelectionMask("EPC", "FFFF", 0);
            _reader.SetMask(mask);
            _reader.EPCRead(false, false);
            Assert.Equal(Epc, _reader.FetchNextTagRead().EPC);
        }

        [Fact]
        public void Continuous_inventory_reads_until_cancelled()
        {
            var read = new System.Threading.ManualResetEventSlim();
            var done = new System.Threading.ManualResetEventSlim();
            _reader.EPCReadEvent += (s, e) => read.Set();
            _reader.EPCReadCompletedEvent += (s, e) => done.Set();
            // The first argument true starts continuous mode, which runs until
            // CancelContinuousEPCInventory.
            _reader.EPCRead(true, false);
            Assert.True(read.Wait(5000));
            _reader.CancelContinuousEPCInventory();
            Assert.True(done.Wait(5000));
            Assert.Equal(Epc, _reader.FetchNextTagRead().EPC);
            Assert.False(_reader.IsBusy());
        }

        [Fact]
        public void Written_user_memory_reads_back()
        {
            // Offset 4 counts in words; eight hex digits fill two words, which ReadMemory(..., 4,
            // 2) reads back.
            _reader.WriteDataOnTag("USR", "CAFE0001", 4, false, false);
            Assert.Equal(Epc, _reader.FetchNextTagWritten().EPC);
            Assert.Equal("CAFE0001", ReadMemory("USR", 4, 2));
        }

        [Fact]
        public void Locked_bank_is_written_only_with_the_access_password()
        {
            // Write errors arrive through this event rather than as an exception, so the message
            // is captured here.
            string error = null;
            _reader.AsynchronousExceptionEvent += (s, e) => error = e.errormessage;
            // The tag's access password is written first, USR is locked while the driver uses it,
            // and "OFF" then clears it so the next write goes without it.
            _reader.WriteDataOnTag("ACP", "11223344", 0, false, false);
            _reader.SetAccessPasswordToUse("11223344");
            _reader.SetTagBlockLockState("USR", 2, false, false);
            Assert.Equal(Epc, _reader.FetchNextTagLocked().EPC);
            _reader.SetAccessPasswordToUse("OFF");

            // Without the password the write reports the access error, and word 0 stays 0000.
            _reader.WriteDataOnTag("USR", "BEEF", 0, false, false);
            Assert.Equal("Access error detected (correct access password set?)", error);
            Assert.Equal("0000", ReadMemory("USR", 0, 1));

            _reader.SetAccessPasswordToUse("11223344");
            _reader.WriteDataOnTag("USR", "BEEF", 0, false, false);
            Assert.Equal("BEEF", ReadMemory("USR", 0, 1));
        }

        [Fact]
        public void Written_NSI_sets_the_AFI_in_the_PC_word()
        {
            // Checked by reading word 1 of the EPC bank, the PC word, which must then be 31A5.
            _reader.WriteDataOnTag("NSI", "1A5", 0, false, false);
            _reader.ReadDataFromTag("EPC", 1, 1, false, false);
            Assert.Equal("31A5", _reader.FetchNextTagRead().EPC);
        }

        [Fact]
        public void Refused_kill_reports_the_reader_error()
        {
            // With the tag's kill password set to 0BADC0DE, killing with 00000001 is refused, and
            // the reader's message becomes the inner exception.
            _reader.WriteDataOnTag("KLP", "0BADC0DE", 0, false, false);
            var refused = Assert.Throws<InvalidOperationException>(() => _reader.KillTag("00000001", false, false));
            Assert.Equal("Access error detected (correct access password set?)", refused.InnerException.Message);
        }
    }
}
