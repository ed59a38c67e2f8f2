/*
 * Each test calls the EasyBiometry and SMC800API wrappers directly and checks their return codes,
 * out values and byte layouts, with no shared state between tests except a temporary BMP file that
 * one test creates and deletes. Template and image byte arrays are checked field by field so that
 * a change in header layout or byte order fails here.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using Jalmedor.Portability;
using Jalmedor.SDKInterop;
using Xunit;
using EB = Jalmedor.SDKInterop.EasyBiometry;

// Jalmedor.SDKInterop over the EasyBiometry, EBCallbacks and SMC800API stand-ins.
public class JalmedorTests
{
	[Fact]
	public void DeviceInfoDescribesTheFingerprintDevice()
	{
		EB.DeviceInfo info;
		Assert.Equal(1, EB.GetNumDevices());
		Assert.Equal(EB.ReturnValues.OK, EB.GetDeviceInfos(out info, 0));
		Assert.Equal("Fingerprint sensor", info.Name.TrimEnd('\0'));
		Assert.Equal(EB.Capabilities.BIOMETRY | EB.Capabilities.IMAGE, info.Capabilities);
		Assert.Equal(EB.DeviceTypes.FINGERPRINT, info.Type);
		// Only one device exists, so index 1 is out of range: the call must return NO_DEVICE and
		// also set the out value to null.
		Assert.Equal(EB.ReturnValues.NO_DEVICE, EB.GetDeviceInfos(out info, 1));
		Assert.Null(info);
	}

	[Fact]
	public void EnrolledTemplateMatchesACaptureOfTheSameFingerOnly()
	{
		EB.Template captured, enrolled, other;
		var statuses = new List<EB.CallbackStatus>();
		// Statuses are collected so the test can check that a capture starts with PLACE_FINGER and
		// ends with REMOVE_FINGER.
		Assert.Equal(EB.ReturnValues.OK, EB.CaptureTemplate(out captured, EB.FingerIDs.RIGHT_INDEX, i => { statuses.Add(i.Status); return 0; }, 1));
		Assert.Equal(EB.ReturnValues.OK, EB.EnrollTemplate(out enrolled, EB.FingerIDs.RIGHT_INDEX, i => 0, 2));
		Assert.Equal(EB.ReturnValues.OK, EB.CaptureTemplate(out other, EB.FingerIDs.LEFT_THUMB, i => 0, 3));
		Assert.Equal(EB.CallbackStatus.PLACE_FINGER, statuses[0]);
		Assert.Equal(EB.CallbackStatus.REMOVE_FINGER, statuses[statuses.Count - 1]);
		Assert.Equal(EB.FingerIDs.RIGHT_INDEX, enrolled.ID);
		Assert.Equal(EB.ReturnValues.OK, EB.VerifyMatchTemplate(captured, enrolled));
		// A LEFT_THUMB capture against a RIGHT_INDEX enrollment must report BIO_NOT_MATCH, not an
		// error code.
		Assert.Equal(EB.ReturnValues.BIO_NOT_MATCH, EB.VerifyMatchTemplate(other, enrolled));
	}

	[Fact]
	public void EveryFingerEnrollsAndMatchesEachTime()
	{
		for (var finger = EB.FingerIDs.RIGHT_THUMB; finger <= EB.FingerIDs.LEFT_LITTLE; finger++)
			for (int i = 0; i < 10; i++)
			{
				EB.Template enrolled, captured;
				// Concatenating the finger into both strings makes a failure message name the
				// finger that failed, across all fingers from RIGHT_THUMB to LEFT_LITTLE, ten
				// rounds each.
				Assert.Equal(finger + ": OK", finger + ": " + EB.EnrollTemplate(out enrolled, finger, n => 0, 0));
				Assert.Equal(EB.ReturnValues.OK, EB.CaptureTemplate(out captured, finger, n => 0, 0));
				Assert.Equal(finger + ": OK", finger + ": " + EB.VerifyMatchTemplate(captured, enrolled));
			}
	}

	[Fact]
	public void CallbackCancelsTheCaptureFromItsOwnThread()
	{
		EB.Template template;
		var statuses = new List<EB.CallbackStatus>();
		int caller = Thread.CurrentThread.ManagedThreadId, callbackThread = caller;
		var result = EB.CaptureTemplate(out template, EB.FingerIDs.LEFT_INDEX, i =>
		{
			callbackThread = Thread.CurrentThread.ManagedThreadId;
			statuses.Add(i.Status);
			Assert.Equal(42u, i.UserData);
			// Returning 1 on SCANNING_FINGER cancels the capture, so the result is CANCELLED and
			// SCANNING_FINGER must be the last status seen, with no callbacks after the cancel.
			return i.Status == EB.CallbackStatus.SCANNING_FINGER ? 1 : 0;
		}, 42);
		Assert.Equal(EB.ReturnValues.CANCELLED, result);
		Assert.Equal(EB.CallbackStatus.SCANNING_FINGER, statuses[statuses.Count - 1]);
		// The callback must run on a thread other than the caller's.
		Assert.NotEqual(caller, callbackThread);
	}

	[Fact]
	public void NullArgumentsGiveBadParameters()
	{
		EB.Template template;
		EB.Image image;
		Assert.Equal(EB.ReturnValues.BAD_PARAMETERS, EB.CaptureTemplate(out template, EB.FingerIDs.RIGHT_THUMB, null, 0));
		Assert.Null(template);
		Assert.Equal(EB.ReturnValues.BAD_PARAMETERS, EB.LoadImage(null, out image));
		Assert.Equal(EB.ReturnValues.BAD_PARAMETERS, EB.VerifyMatchTemplate(null, EB.Template.FromData(EB.DeviceTypes.FINGERPRINT, EB.BioFormats.SAGEM, EB.FingerIDs.UNKNOWN, new byte[1])));
		string message;
		Assert.Equal(EB.ReturnValues.OK, EB.GetErrorMessage(EB.ReturnValues.BAD_PARAMETERS, out message));
		Assert.Equal("Bad parameters", message);
	}

	[Fact]
	public void TemplateFromDataRoundTripsThroughByteArray()
	{
		byte[] data = new byte[500];
		for (int i = 0; i < data.Length; i++) data[i] = (byte)(i * 7);
		byte[] bytes = EB.Template.FromData(EB.DeviceTypes.FINGERPRINT, EB.BioFormats.IDENTIX_ISO, EB.FingerIDs.LEFT_RING, data).ToByteArray();
		// Size and data length are little-endian: 00 02 00 00 is 512, the 500 data bytes plus the
		// 12-byte header, and F4 01 is 500.
		Assert.Equal(new byte[] { 0x00, 0x02, 0x00, 0x00, 1, 1, 7, 9, 0xF4, 0x01, 0, 0 }, System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Take(bytes, 12)));
		EB.Template copy = EB.Template.FromByteArray(bytes);
		Assert.Equal(512u, copy.Size);
		Assert.Equal(EB.BioFormats.IDENTIX_ISO, copy.Format);
		Assert.Equal(EB.FingerIDs.LEFT_RING, copy.ID);
		Assert.Equal(data, copy.Data);
	}

	[Fact]
	public void ImageFromByteArrayReadsItsHeader()
	{
		// The fields are little-endian: 24 total bytes, then 3 by 2 pixels, DPI F4 01 = 500 and F5
		// 01 = 501, and a 6-byte data size. The 18-byte header plus 6 pixels gives the 24 in the
		// first field.
		byte[] bytes = { 24, 0, 0, 0, 1, 1, 3, 0, 2, 0, 0xF4, 0x01, 0xF5, 0x01, 6, 0, 0, 0, 10, 20, 30, 40, 50, 60 };
		EB.Image image = EB.Image.FromByteArray(bytes);
		Assert.Equal(24u, image.Size);
		Assert.Equal(1, image.Version);
		Assert.Equal(EB.PixelFormat.GRAY8, image.PixelFormat);
		Assert.Equal(3, image.Width);
		Assert.Equal(2, image.Height);
		Assert.Equal(500, image.HorizDPI);
		Assert.Equal(501, image.VertDPI);
		Assert.Equal(6u, image.DataSize);
		Assert.Equal(new byte[] { 10, 20, 30, 40, 50, 60 }, image.Data);
		// Writing the image back must reproduce the input bytes exactly.
		Assert.Equal(bytes, image.ToByteArray());
		image.Dispose();
	}

	[Fact]
	public void CapturedImageSavesAndLoadsAsBmp()
	{
		EB.Image image, loaded;
		string file = Path.Combine(Path.GetTempPath(), "jalmedor_test.bmp");
		Assert.Equal(EB.ReturnValues.OK, EB.CaptureImage(out image));
		Assert.Equal(EB.ReturnValues.OK, EB.SaveImage(file, image, EB.ImageFormats.BMP));
		Assert.Equal(EB.ReturnValues.OK, EB.LoadImage(file, out loaded));
		Assert.Equal(image.Width, loaded.Width);
		Assert.Equal(image.Data, loaded.Data);
		// An ImageFormats value of 9 is not a supported format, so saving must return
		// UNSUPPORTED_FILEFORMAT.
		Assert.Equal(EB.ReturnValues.UNSUPPORTED_FILEFORMAT, EB.SaveImage(file, image, (EB.ImageFormats)9));
		File.Delete(file);
	}

	[Fact]
	public void BitmapStreamBmpReadsBackInSystemDrawing()
	{
		IntPtr bits = Marshal.AllocHGlobal(6);
		Marshal.Copy(new byte[] { 10, 20, 30, 40, 50, 60 }, 0, bits, 6);
		// The 3 by 2 source holds rows 10 20 30 and 40 50 60, so plain pixel (2,0) is 30 and pixel
		// (0,1) is 40.
		using (Bitmap plain = new Bitmap(BitmapStream.Get8BitBitmapStream(3, 2, bits)))
		using (Bitmap rotated = new Bitmap(BitmapStream.GetRotated8BitBitmapStream(3, 2, bits)))
		{
			Assert.Equal(new Size(3, 2), plain.Size);
			Assert.Equal(Color.FromArgb(30, 30, 30).ToArgb(), plain.GetPixel(2, 0).ToArgb());
			Assert.Equal(Color.FromArgb(40, 40, 40).ToArgb(), plain.GetPixel(0, 1).ToArgb());
			// The rotated bitmap is 2 by 3, turned clockwise: rotated (x,y) comes from source
			// column y, row 1 - x, so (0,0) is 40 and (1,2) is 30.
			Assert.Equal(new Size(2, 3), rotated.Size);
			Assert.Equal(Color.FromArgb(40, 40, 40).ToArgb(), rotated.GetPixel(0, 0).ToArgb());
			Assert.Equal(Color.FromArgb(30, 30, 30).ToArgb(), rotated.GetPixel(1, 2).ToArgb());
		}
		// The unmanaged buffer is freed only after both bitmaps have been disposed by the using
		// blocks.
		Marshal.FreeHGlobal(bits);
	}

	[Fact]
	public void HalReportsConfigurationAndModules()
	{
		SMC800API.DeviceConfig config;
		SMC800API.ModuleInfo module;
		uint count;
		bool present;
		Assert.Equal(SMC800API.ReturnValues.SUCCESS, SMC800API.GetDeviceConfig(out config));
		Assert.Equal("SMC800", config.ModelID.TrimEnd('\0'));
		Assert.True(config.MemorySize > 0);
		Assert.Equal(SMC800API.ReturnValues.SUCCESS, SMC800API.GetNumModules(out count));
		Assert.Equal(5u, count);
		Assert.Equal(SMC800API.ReturnValues.SUCCESS, SMC800API.GetModuleInfo(1, out module));
		Assert.Equal(SMC800API.Modules.BIOMETRIC_SENSOR, module.ModuleType);
		// The module count is 5, so the valid indexes are 0 to 4. Index 5 gives OUT_OF_BOUNDS and
		// a null module.
		Assert.Equal(SMC800API.ReturnValues.OUT_OF_BOUNDS, SMC800API.GetModuleInfo(5, out module));
		Assert.Null(module);
		SMC800API.IsModulePresent(SMC800API.Modules.GSM, out present);
		Assert.False(present);
		// The GSM module is reported as absent, so switching the RF mode to GSM is rejected with
		// BAD_PARAMETER.
		Assert.Equal(SMC800API.ReturnValues.BAD_PARAMETER, SMC800API.SetRfMode(SMC800API.RfModes.GSM));
	}
}
