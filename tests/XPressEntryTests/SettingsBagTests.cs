/*
 * Checks cSettingsVariables' change tracking: an assignment that alters a value is recorded in
 * AllChanged under the property's name, ClearChanges empties the record, and nothing is recorded
 * while the private m_bloading flag is set. It also checks that a failed DeserializeHash reports
 * an error and a successful one restores serialized changes.
 */
using System.Reflection;
using XPressEntry;
using Xunit;

public class SettingsBagTests
{
    [Fact]
    public void RecordsRealChangesUnderThePropertyNameUnlessLoading()
    {
        var s = new cSettingsVariables();
        s.Limit = 2500; // the default: no change
        Assert.Empty(s.AllChanged);

        s.Limit = 10;
        s.ShowMaps = true;
        Assert.Equal(10, s.AllChanged["Limit"]);
        Assert.Equal(true, s.GetChangedSettings()["ShowMaps"]);
        Assert.Equal(2, s.AllChanged.Count);

        s.ClearChanges();
        Assert.Empty(s.AllChanged);

        // Reflection sets the non-public loading flag, so the next assignment runs as it would
        // during a load.
        typeof(cSettingsVariables).GetField("m_bloading", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(s, true);
        s.Limit = 5;
        Assert.Empty(s.AllChanged);
        Assert.Equal(5, s.Limit);
    }

    [Fact]
    public void SerializedRecordComesBackAndAMissingOneIsReported()
    {
        var s = new cSettingsVariables();
        string sErr = "";
        Assert.False(s.DeserializeHash(ref sErr));
        Assert.Equal("Settings do not exist", sErr);

        s.MainAppFunction = "Muster";
        s.ThumbnailSize = 64;
        Assert.True(s.SerializeHash(ref sErr));
        Assert.NotEmpty(s.AllChangedValue);
        s.ClearChanges();

        // The changes cleared after serializing come back into AllChanged when deserialized.
        Assert.True(s.DeserializeHash(ref sErr));
        Assert.Equal("Muster", s.AllChanged["MainAppFunction"]);
        Assert.Equal(64, s.AllChanged["ThumbnailSize"]);
        Assert.Equal(2, s.AllChanged.Count);
    }
}
