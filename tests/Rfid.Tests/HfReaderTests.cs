/*
 * Runs each HF reader driver class against two RfidReaderSim instances that hold the same ISO tag.
 * A hex-frame simulator serves QuasarMR1 and QuasarSR, and an ASCII simulator serves QuasarMX and
 * QR15 over TCP and DeskID_ISO through its pty. xUnit builds a new instance per test, so tag sets
 * and lock states start clean each time. Open maps the theory's class name to a connected driver,
 * and ReadTag runs one inventory and pops its result. The theories cover serial numbers, block
 * write, read and lock, AFI selection, raw command access, output pins, empty inventories,
 * collisions, continuous inventories and a device hanging up while a driver opens.
 */
using System;
using RfidReaderSimulator;
using Xunit;
using ZensaLix;

namespace Rfid.Tests
{
    /// <summary>The HF reader classes of 054 against the simulator: hex frame and text readers over TCP, the serial-only DeskID_ISO over a pty.</summary>
    public class HfReaderTests : IDisposable
    {
        /// <summary>
        /// The single tag UID both simulators hold at the start; reads are compared against it.
        /// </summary>
        const string Uid = "E004010012345678";
        /// <summary>
        /// The second argument is the serial number the simulator reports, checked by the
        /// serial-number theory.
        /// </summary>
        readonly RfidReaderSim _hex = new RfidReaderSim(ReaderKind.HexFrame, "00112233");
        readonly RfidReaderSim _text = new RfidReaderSim(ReaderKind.AsciiHf, "00445566");
        readonly int _hexPort, _textPort;

        public HfReaderTests()
        {
            _hex.HfTags.Add(new HfTag(Uid));
            _text.HfTags.Add(new HfTag(Uid));
            // Open connects to the ports returned here.
            _hexPort = _hex.ListenTcp(0);
            _textPort = _text.ListenTcp(0);
        }

        public void Dispose()
        {
            _hex.Dispose();
            _text.Dispose();
        }

        IRfidReader Open(string readerClass)
        {
            switch (readerClass)
            {
                // Any name not matched falls through to QR15.
                case "QuasarMR1": return new QuasarMR1("127.0.0.1", _hexPort);
                case "QuasarSR": return new QuasarSR("127.0.0.1", _hexPort);
                case "QuasarMX": return new QuasarMX("127.0.0.1", _textPort);
                // DeskID_ISO has no TCP constructor, so it reaches the ASCII simulator through a
                // pty instead.
                case "DeskID_ISO": return new DeskID_ISO(_text.OpenPty());
                default: return new QR15("127.0.0.1", _textPort);
            }
        }

        /// <summary>
        /// Drivers that accept Auto use it; the others are asked for ISO15693ASK100 explicitly.
        /// </summary>
        static TagType TypeFor(IRfidReader reader) => reader.TagTypeSupported(TagType.Auto) ? TagType.Auto : TagType.ISO15693ASK100;

        /// <summary>
        /// ReadSingleTagId fills the driver's tag queue and FetchNextTag takes from it, so the two
        /// must run in this order.
        /// </summary>
        static RfidTag ReadTag(IRfidReader reader)
        {
            reader.ReadSingleTagId(TypeFor(reader));
            return reader.FetchNextTag();
        }

        [Theory]
        [InlineData("QuasarMR1", "00112233")]
        [InlineData("QuasarSR", "00112233")]
        [InlineData("QuasarMX", "00445566")]
        [InlineData("QR15", "00445566")]
        [InlineData("DeskID_ISO", "00445566")]
        public void Reader_reads_serial_number_and_tag(string readerClass, string serial)
        {
            var reader = Open(readerClass);
            // Disposed even when an assertion fails, so the driver closes before the simulator is
            // disposed.
            using ((IDisposable)reader)
            {
                Assert.Equal(serial, reader.ReaderSerialNumber());
                Assert.Equal(Uid, ReadTag(reader).TagId);
            }
        }

        [Theory]
        [InlineData("QuasarMR1")]
        [InlineData("QuasarSR")]
        [InlineData("QuasarMX")]
        [InlineData("QR15")]
        [InlineData("DeskID_ISO")]
        public void Written_blocks_read_back_and_a_locked_block_refuses_writing(string readerClass)
        {
            var reader = Open(readerClass);
            using ((IDisposable)reader)
            {
                var tag = ReadTag(reader);
                // Blocks hold four bytes here: "HELLO" fills block 2 with "HELL" and block 3 with
                // "O" plus NULs, which TrimEnd removes after reading both blocks back.
                reader.WriteDataOnTag(tag, "HELLO", 2);
                reader.ReadDataFromTag(tag, 2, 2);
                Assert.Equal("HELLO", reader.FetchNextBlock().TrimEnd('\0'));

                // Only block 2 is locked; the refused write must throw and leave the block as
                // "HELL".
                reader.LockTagBlock(2, tag);
                Assert.Throws<InvalidOperationException>(() => reader.WriteDataOnTag(tag, "WORLD", 2));
                // the error answer was read to its end: the next command gets its own answer
                reader.ReadDataFromTag(tag, 2, 1);
                Assert.Equal("HELL", reader.FetchNextBlock());
            }
        }

        [Theory]
        [InlineData("QuasarMX")]
        [InlineData("QR15")]
        [InlineData("DeskID_ISO")]
        public void Written_AFI_selects_the_tag_in_inventory_until_locked(string readerClass)
        {
            var reader = Open(readerClass);
            using ((IDisposable)reader)
            {
                var tag = ReadTag(reader);
                // After Afi.Medical is written, an inventory filtered on it finds the tag, while
                // one filtered on Afi.Gaming finds nothing and FetchNextTag throws.
                reader.WriteAfi(tag, (byte)Afi.Medical);
                reader.ReadSingleTagId(TagType.ISO15693ASK100, (byte)Afi.Medical);
                Assert.Equal(Uid, reader.FetchNextTag().TagId);
                reader.ReadSingleTagId(TagType.ISO15693ASK100, (byte)Afi.Gaming);
                Assert.Throws<InvalidOperationException>(() => reader.FetchNextTag());

                // Once the AFI is locked, writing another value must throw.
                reader.LockAfi(tag);
                Assert.Throws<InvalidOperationException>(() => reader.WriteAfi(tag, (byte)Afi.Gaming));
            }
        }
    
        [Theory]
        [InlineData("QuasarMR1", "20210001", "2100112233")]
        [InlineData("QuasarMX", "RSN", "00445566")]
        public void Direct_access_adds_and_strips_the_checksum(string readerClass, string command, string answer)
        {
            var reader = Open(readerClass);
            using ((IDisposable)reader)
            {
                // The command is given without checksum, and the answer must come back without
                // one, for both the hex-frame and ASCII protocols.
                reader.ReaderDirectSend(command);
                Assert.Equal(answer, reader.ReaderDirectRead());
            }
        }

        [Theory]
        [InlineData("QuasarMR1")]
        [InlineData("QuasarSR")]
        public void Output_pin_set_after_an_antenna_changes_only_its_own_line(string readerClass)
        {
            var reader = Open(readerClass);
            using ((IDisposable)reader)
            {
                Assert.Equal(1, reader.AntennaSelected());
                reader.AntennaSelected(1);
                // Raising pin 2 after selecting an antenna must leave the antenna bits of the
                // lines register as they were.
                reader.SetOutputPinHigh(2, true);
                // the lines register: antenna 1 is "00", pin 2 adds 0x02
                reader.ReaderDirectSend("20220801");
                Assert.Equal("2202", reader.ReaderDirectRead());
                Assert.Equal(3, reader.AntennaSelected());
            }
        }

        [Theory]
        [InlineData("QuasarMR1")]
        [InlineData("QuasarMX")]
        [InlineData("QR15")]
        [InlineData("DeskID_ISO")]
        public void Inventory_without_tag_completes_empty_and_memory_access_fails(string readerClass)
        {
            // Both simulators are emptied before the driver connects, so every reader class sees
            // no tag.
            _hex.HfTags.Clear();
            _text.HfTags.Clear();
            var reader = Open(readerClass);
            using ((IDisposable)reader)
            {
                bool completed = false;
                // The event must already be raised when ReadSingleTagId returns, since the
                // assertion follows right after it.
                reader.InventoryCompletedEvent += (s, e) => completed = true;
                reader.ReadSingleTagId(TypeFor(reader));
                Assert.True(completed);
                Assert.Throws<InvalidOperationException>(() => reader.FetchNextTag());

                // No inventory produced this tag, so it is built by hand: typed ISO15693 for
                // readers that accept Auto, ISO15693ASK100 otherwise.
                var absent = new RfidTag(TypeFor(reader) == TagType.Auto ? TagType.ISO15693 : TagType.ISO15693ASK100) { TagId = Uid };
                Assert.Throws<InvalidOperationException>(() => reader.ReadDataFromTag(absent, 0, 1));
            }
        }

        [Theory]
        [InlineData("QuasarMX")]
        [InlineData("QR15")]
        [InlineData("DeskID_ISO")]
        public void Single_slot_inventory_reports_a_collision_and_multi_slot_reads_every_tag(string readerClass)
        {
            // The second tag is added only to the ASCII simulator, which all three classes here
            // use.
            _text.HfTags.Add(new HfTag("E004010087654321"));
            var reader = Open(readerClass);
            using ((IDisposable)reader)
            {
                // A single-slot read with two tags in the field must throw instead of returning
                // one of them.
                Assert.Throws<InvalidOperationException>(() => reader.ReadSingleTagId(TagType.ISO15693ASK100));

                var done = new System.Threading.ManualResetEventSlim();
                reader.TagIdReadCompletedEvent += (s, e) => done.Set();
                // The multi-slot read finishes asynchronously; the wait is capped at 5 s, and
                // afterwards both tags are fetched, first-added first.
                reader.ReadUniqueTagIds(TagType.ISO15693ASK100);
                Assert.True(done.Wait(5000));
                Assert.Equal(new[] { Uid, "E004010087654321" }, new[] { reader.FetchNextTag().TagId, reader.FetchNextTag().TagId });
            }
        }

        [Theory]
        [InlineData("QuasarMR1")]
        [InlineData("QuasarMX")]
        [InlineData("DeskID_ISO")]
        public void Continuous_inventory_reads_until_cancelled(string readerClass)
        {
            var reader = Open(readerClass);
            using ((IDisposable)reader)
            {
                var read = new System.Threading.ManualResetEventSlim();
                var done = new System.Threading.ManualResetEventSlim();
                reader.TagIdReadEvent += (s, e) => read.Set();
                reader.TagIdReadCompletedEvent += (s, e) => done.Set();
                // Reading goes on in the background: the first TagIdReadEvent proves one tag was
                // read, and the completed event after the cancel proves the loop ended.
                reader.ReadTagIdsContinuously(TypeFor(reader));
                Assert.True(read.Wait(5000));
                reader.CancelContinuousTagIdRead();
                Assert.True(done.Wait(5000));
                // The driver reports "no error" as an exception carrying this message, not as
                // null.
                Assert.Equal("No exception has occurred", reader.AsyncronousException().Message);
                Assert.Equal(Uid, reader.FetchNextTag().TagId);
                Assert.False(reader.IsBusy());
            }
        }

        [Theory]
        [InlineData("QuasarMR1")]
        [InlineData("QuasarSR")]
        [InlineData("QuasarMX")]
        [InlineData("QR15")]
        [InlineData("DeskID_ISO")]
        public void Continuous_inventory_cancelled_right_after_the_start_ends(string readerClass)
        {
            var reader = Open(readerClass);
            using ((IDisposable)reader)
            {
                var done = new System.Threading.ManualResetEventSlim();
                reader.TagIdReadCompletedEvent += (s, e) => done.Set();
                // Cancelling right after the start must still end the loop and leave the reader
                // usable for a normal read.
                reader.ReadTagIdsContinuously(TypeFor(reader));
                reader.CancelContinuousTagIdRead();
                Assert.True(done.Wait(5000));
                Assert.Equal("No exception has occurred", reader.AsyncronousException().Message);
                Assert.Equal(Uid, ReadTag(reader).TagId);
            }
        }

        [Theory]
        [InlineData("QuasarMX")]
        [InlineData("DeskID_UHF")]
        public void Opening_a_reader_that_hangs_up_fails_instead_of_hanging(string readerClass)
        {
            // A bare listener acts as the device: it accepts, reads the first command up to CR and
            // hangs up.
            var device = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            device.Start();
            int port = ((System.Net.IPEndPoint)device.LocalEndpoint).Port;
            // The driver is opened on a worker task, so a hanging constructor shows up as a
            // timeout instead of blocking the test.
            var open = System.Threading.Tasks.Task.Run(() => readerClass == "DeskID_UHF"
                ? (IDisposable)new UHFdevices.DeskID_UHF("127.0.0.1", port, "ETSI") : new QuasarMX("127.0.0.1", port));
            // the device takes the first command and closes the connection
            using (var host = device.AcceptTcpClient())
            {
                var line = host.GetStream();
                int b;
                // Stops at carriage return or end of stream, consuming exactly one command before
                // the connection closes.
                do b = line.ReadByte(); while (b != '\r' && b != -1);
            }
            device.Stop();
            // Task implements IAsyncResult, and its handle is signalled when the constructor ends
            // either way; the AggregateException's inner exception is the one the constructor
            // threw.
            Assert.True(((IAsyncResult)open).AsyncWaitHandle.WaitOne(5000));
            Assert.IsType<InvalidOperationException>(open.Exception.InnerException);
        }
    }
}
