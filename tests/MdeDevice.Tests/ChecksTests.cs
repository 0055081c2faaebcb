/*
 * Checks that the server certificate policy tells certificates apart by serial number alone. Two
 * self-signed certificates are built whose serials differ only in the last byte, and the policy
 * must accept the first and refuse the second.
 */
using System;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using belnetor.MDE.Device.App;
using Xunit;

namespace MdeDevice.Tests
{
    public class ChecksTests
    {
        /// <summary>
        /// Builds a self-signed X.509 v3 certificate with the given serial, a fresh RSA key and a
        /// SHA-256 signature, valid from one day ago to one day ahead so it is current by date.
        /// </summary>
        static X509Certificate2 Certificate(byte[] serial)
        {
            using (RSA key = RSA.Create())
            {
                Mono.Security.X509.X509CertificateBuilder builder = new Mono.Security.X509.X509CertificateBuilder(3);
                builder.SerialNumber = serial;
                builder.IssuerName = "CN=mde-server";
                builder.SubjectName = "CN=mde-server";
                builder.SubjectPublicKey = key;
                builder.NotBefore = DateTime.UtcNow.AddDays(-1);
                builder.NotAfter = DateTime.UtcNow.AddDays(1);
                builder.Hash = "SHA256";
                return new X509Certificate2(builder.Sign(key));
            }
        }

        [Fact]
        public void OnlyThePinnedServerCertificateIsAccepted()
        {
            CustomCertificatePolicy policy = new CustomCertificatePolicy();
            // serial as GetSerialNumberString shows it
            byte[] pinned = { 0x2E, 0x9C, 0x99, 0x7D, 0x47, 0xB6, 0x65, 0xA3, 0x4E, 0x16, 0x7C, 0x9A, 0x19, 0x77, 0x3F, 0x12 };
            byte[] other = (byte[])pinned.Clone();
            other[15] = 0x13;
            // Confirms the serial bytes come out unchanged as the hex string before the policy is
            // asked about them.
            Assert.Equal("2E9C997D47B665A34E167C9A19773F12", Certificate(pinned).GetSerialNumberString());

            // No service point or request and a problem code of 0 are passed, so the two calls
            // differ only in the certificate.
            Assert.True(policy.CheckValidationResult(null, Certificate(pinned), null, 0));
            Assert.False(policy.CheckValidationResult(null, Certificate(other), null, 0));
        }
    }
}
