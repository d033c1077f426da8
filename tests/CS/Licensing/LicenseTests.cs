using System;
using System.IO;
using System.Xml;
using Misario.Licensing;
using Misario.Licensing.Constraints;
using Xunit;

namespace Misario.Tests.CS.Licensing
{
	public class LicenseTests
	{
		private static TimeConstraint Window(int startDays, int endDays)
		{
			TimeConstraint window = new TimeConstraint();
			window.StartDate = DateTime.Today.AddDays(startDays);
			window.EndDate = DateTime.Today.AddDays(endDays);
			return window;
		}

		private static License LicenseWith(Constraint constraint)
		{
			License license = new License();
			LicensedItem item = new LicensedItem();
			item.Key = "Product";
			item.Value = "5";
			license.Add(item);
			license.Constraints.Add(constraint);
			return license;
		}

		[Fact]
		public void TimeWindowHoldsOnlyWhileOpen()
		{
			TimeConstraint passed = Window(-30, -1);
			Assert.False(passed.IsValid());
			Assert.True(Window(-1, 1).IsValid());
			Assert.Equal(DateTime.Today.AddDays(-1).ToString("s"), passed.GetConstraintValues()["EndDate"]);
		}

		[Fact]
		public void VolumeSerialOfAnotherMachineFails()
		{
			VolumeSerialNumberConstraint other = new VolumeSerialNumberConstraint("0000-NOT-THIS-MACHINE");
			Assert.False(other.IsValid());
			Assert.Equal("0000-NOT-THIS-MACHINE", other.GetConstraintValues()["VolumeSerialNumber"]);
			Assert.True(new VolumeSerialNumberConstraint(SystemInfo.GetVolumeSerialNumber().ToLower()).IsValid());
		}

		[Fact]
		public void ContainerAndLicenseNeedAllConstraints()
		{
			ContainerConstraint both = new ContainerConstraint();
			both.Constraints.Add(Window(-1, 1));
			both.Constraints.Add(new VolumeSerialNumberConstraint("0000-NOT-THIS-MACHINE"));
			Assert.False(both.IsValid());
			Assert.Empty(both.GetConstraintValues());
			Assert.False(LicenseWith(both).IsValid());
			Assert.True(LicenseWith(Window(-1, 1)).IsValid());
			Assert.False(new License().IsValid());
		}

		[Fact]
		public void XmlKeepsItemsAndNestedConstraints()
		{
			ContainerConstraint container = new ContainerConstraint();
			container.Constraints.Add(Window(-30, -1));
			StringWriter text = new StringWriter();
			LicenseWith(container).ToXML(new XmlTextWriter(text), null, null);
			XmlDocument document = new XmlDocument();
			document.LoadXml(text.ToString());

			License read = new License();
			read.FromXML(document.DocumentElement, null, null);
			Assert.Equal("5", read.LicensedItems["Product"].Value);
			ContainerConstraint readContainer = (ContainerConstraint)read.Constraints[0];
			Assert.Equal(DateTime.Today.AddDays(-1), ((TimeConstraint)readContainer.Constraints[0]).EndDate);
			Assert.False(read.IsValid());
		}

		[Fact]
		public void EncryptedLicenceNeedsItsKey()
		{
			XmlDocument document = new XmlDocument();
			document.LoadXml("<License IsEncrypted=\"true\">AAAA</License>");
			Assert.Throws<InvalidOperationException>(() => new License().FromXML(document.DocumentElement, null, null));
		}

		[Fact]
		public void LoadRejectsMissingAndMalformedFiles()
		{
			string path = Path.GetTempFileName();
			try
			{
				Assert.ThrowsAny<IOException>(() => new License().Load(path + ".missing"));
				File.WriteAllText(path, "<License><LicensedItem");
				Assert.Throws<XmlException>(() => new License().Load(path));
				File.WriteAllText(path, "<Settings/>");
				Assert.Throws<XmlException>(() => new License().Load(path));
				File.WriteAllText(path, "<License><Constraint Type=\"System.String\"/></License>");
				Assert.Throws<XmlException>(() => new License().Load(path));
			}
			finally
			{
				File.Delete(path);
			}
		}
	}
}
