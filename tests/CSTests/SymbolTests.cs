/*
 * Tests check MDP message framing and the byte-at-a-time parser, the fingerprint reader's failed
 * open and its state events, the native sizes of two marshalled structs, and return-code text.
 * They also check that sled power reports errors when there are no serial ports, and that the
 * finger chooser dialog offers only limited fingers and returns the one picked. The chooser test
 * works its modal dialog through a timer on the UI message loop.
 */
extern alias bscr;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Xunit;
using FP = bscr::Symbol.BSCR.FingerPrint;
using RC = bscr::Symbol.BSCR.FingerPrint.FingerPrintReturnCode;
using FPState = bscr::Symbol.BSCR.FingerPrintState;

// Symbol.BSCR (on the tci stand-in), GarleTix's MDP framing and sled power, MUGPDAFingerSelect's
// finger chooser.
public class SymbolTests
{
    [Fact]
    public void MDPMessageFramesSyncPortLengthAndData()
    {
        MDPMessage msg = new MDPMessage(0, new byte[] { 0x0B, 0x03, 0x00 });
        // The expected string is 0x21, then port 00, then length 03, then the three data bytes.
        Assert.Equal("21 00 03 0B 03 00", msg.ToString());
        Assert.Equal(new byte[] { 0x0B, 0x03, 0x00 }, msg.Data);
    }

    [Fact]
    public void ParserJoinsMessageSplitAcrossReadsAndResyncsAfterNoise()
    {
        MDPMessageParser parser = new MDPMessageParser();
        List<string> got = new List<string>();
        // The leading 55 00 and the 13 between messages are noise. The message 21 02 02 AA BB
        // (port 02, length 02, data AA BB) is split over three reads. It is followed by 21 05 00,
        // which has length 0 and no data.
        byte[][] reads = { new byte[] { 0x55, 0x00, 0x21, 0x02 }, new byte[] { 0x02, 0xAA }, new byte[] { 0xBB, 0x13, 0x21, 0x05, 0x00 } };
        foreach (byte[] read in reads)
            foreach (byte b in read)
            {
                // Parse returns null until the last byte of a message arrives.
                MDPMessage msg = parser.Parse(b);
                if (msg != null) got.Add(msg.ToString());
            }
        Assert.Equal(new[] { "21 02 02 AA BB", "21 05 00" }, got);
    }

    [Fact]
    public void ReaderOpenStopsAtRefusedAuthentication()
    {
        var manager = new bscr::Symbol.BSCR.Internal.FingerPrintManager();
        List<FPState> states = new List<FPState>();
        manager.StateChanged += (s, e) => states.Add(e.State);

        // The open fails at authentication, so only Initializing and Initialized are raised before
        // the throw.
        var ex = Assert.Throws<bscr::Symbol.BSCR.FingerPrintManagerException>(() => manager.OpenFingerprintReader());
        Assert.Equal("Fingerprint reader could not be authenticated.", ex.Message);
        Assert.Equal(RC.STERR_INVALID_LICENSE, ex.ReturnCode);
        Assert.Equal(new[] { FPState.Initializing, FPState.Initialized }, states.ToArray());

        // Closing still works after the failed open.
        manager.CloseFingerprintReader();
        Assert.Equal(FPState.Closed, manager.CurrentFingerprintState);
    }

    [Fact]
    public void ReaderListAndRepairDataMarshalAtTheirNativeSizes()
    {
        // 4 + 5 readers of (4 + 3 strings of 50 one-byte chars, padded to 156).
        Assert.Equal(784, Marshal.SizeOf(typeof(FP.ReaderListStruct)));
        // 360 + 256 ints, 2 + 50 pixels of 4, 4 doubles at 2672, then 360 ints.
        Assert.Equal(4144, Marshal.SizeOf(typeof(FP.RepairDataStruct)));
    }

    [Fact]
    public void ReturnCodeMessageKnownAndUnknown()
    {
        Assert.Equal("Invalid license.", FP.GetReturnCodeErrorMsg(RC.STERR_INVALID_LICENSE));
        Assert.Equal("", FP.GetReturnCodeErrorMsg((RC)(-7)));
    }

    [Fact]
    public void SledPowerOnFailsWithItsErrorWithoutSerialPorts()
    {
        GarleTix.clsSymbolPower power = new GarleTix.clsSymbolPower();
        // A nonzero return marks failure, and LastError then carries the power-on step's prefix.
        Assert.NotEqual(0, power.DoPowerOn());
        Assert.StartsWith("frmFingerImport.PowerOnCOM1:", power.LastError());
        Assert.Equal(0, power.DoPowerOff());
    }

    [Fact]
    public void FingerChooserOffersOnlyLimitedFingersAndReturnsPick()
    {
        var chooser = new MUGPDAFingerSelect.clsMUGPDAFingerSelect();
        chooser.Finger = "LI";
        chooser.LimitFingers = true;
        chooser.LimitedFingers = new[] { "RI", "LI", "LM" };
        // Only the first two LimitedFingers (RI, LI) are offered. The current finger LI is at
        // index 1, so it is preselected.
        chooser.NumLimitedFingers = 2;
        List<string> offered = new List<string>();
        int preselected = -1;
        // Display blocks in a modal loop. A WinForms timer ticks on that loop every 100 ms until
        // the form appears.
        Timer timer = new Timer();
        timer.Interval = 100;
        timer.Tick += (s, e) =>
        {
            Form form = Application.OpenForms.OfType<MUGPDAFingerSelect.frmFingerSelect>().FirstOrDefault();
            if (form == null) return;
            timer.Stop();
            try
            {
                ListBox list = form.Controls.OfType<ListBox>().Single();
                // The first two characters of each item are its finger code.
                offered.AddRange(list.Items.Cast<object>().Select(i => i.ToString().Substring(0, 2)));
                preselected = list.SelectedIndex;
                list.SelectedIndex = 0;
                form.Controls.OfType<Button>().Single(b => b.Text == "OK").PerformClick();
            }
            finally { form.Close(); }
        };
        timer.Start();

        // True after OK, with Finger set to index 0, RI.
        Assert.True(chooser.Display());
        Assert.Equal(new[] { "RI", "LI" }, offered);
        Assert.Equal(1, preselected);
        Assert.Equal("RI", chooser.Finger);
    }
}
