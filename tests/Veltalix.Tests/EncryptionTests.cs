/*
 * Round-trips a fixed UTF-8 byte array through three byte ciphers in Veltalix.IO.Encryption. Each
 * cipher rewrites the array in place through a ref parameter. The last test also checks that a
 * changed ciphertext is refused.
 */
using System;
using System.Linq;
using System.Text;
using Veltalix.IO.Encryption;
using Xunit;

public class EncryptionTests
{
    static readonly byte[] Plain = Encoding.UTF8.GetBytes("出库单 PT-0001, 12.50");

    [Fact]
    public void XorKeyPositioningRoundTrips()
    {
        // The ciphers overwrite the array, so a copy is used to keep Plain intact for the
        // comparisons.
        byte[] b = (byte[])Plain.Clone();
        XorKeyPositioning.Encryption("key", ref b);
        Assert.NotEqual(Plain, b);
        // Encryption takes the key as a string and UnEncryption as its UTF-8 bytes; the two must
        // agree for the round trip.
        XorKeyPositioning.UnEncryption(Encoding.UTF8.GetBytes("key"), ref b);
        Assert.Equal(Plain, b);
    }

    [Fact]
    public void ParitySwapFlipsTheLowBitBothWays()
    {
        byte[] b = { 0, 1, 254, 255 };
        ParitySwap.Encryption(ref b);
        // Only bit 0 changes: 0↔1 and 254↔255. Doing it again restores the input.
        Assert.Equal(new byte[] { 1, 0, 255, 254 }, b);
        ParitySwap.UnEncryption(ref b);
        Assert.Equal(new byte[] { 0, 1, 254, 255 }, b);
    }

    [Fact]
    public void AutoVerificationRoundTripsAndRefusesAChangedSequence()
    {
        byte[] b = (byte[])Plain.Clone();
        // No key is passed; the method needs only the bytes.
        AutoVerificationXorKeyPositioning.Encryption(ref b);
        byte[] copy = (byte[])b.Clone();
        AutoVerificationXorKeyPositioning.UnEncryption(ref b);
        Assert.Equal(Plain, b);
        // Flips bit 4 of the first byte so the ciphertext no longer matches its check.
        copy[0] ^= 0x10;
        // Assert.Throws demands the exact type Exception, not a subclass.
        Assert.Throws<Exception>(() => AutoVerificationXorKeyPositioning.UnEncryption(ref copy));
    }
}
