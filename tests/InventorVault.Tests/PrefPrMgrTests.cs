using System;
using System.IO;
using System.Reflection;
using Connectivity.Common;
using Xunit;

// 032's prompt manager as the add-in's native part reaches it (its callers stay out of the build):
// PrefPrMgr.Instance() is the shared "InventorVault" manager over the global preferences.
public class PrefPrMgrTests : IDisposable
{
    private readonly string m_dir = Path.Combine(Path.GetTempPath(), "invvault-" + Guid.NewGuid().ToString("N"));

    public PrefPrMgrTests()
    {
        // The preferences live under ApplicationData, which Mono takes from XDG_CONFIG_HOME.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", m_dir);
    }

    public void Dispose()
    {
        if (Directory.Exists(m_dir))
            Directory.Delete(m_dir, true);
    }

    private static PromptManager Instance()
    {
        Type type = Type.GetType("InventorVault.Prompts.PrefPrMgr, InventorVault", true);
        return (PromptManager)type.GetMethod("Instance", BindingFlags.Public | BindingFlags.Static).Invoke(null, null);
    }

    private static PromptItem Item(string id)
    {
        return new PromptItem(id, "Check in the drawing?", "", "InventorVault", EPromptStyle.Information,
            EPromptResponse.Yes, EPromptResponse.None, EPromptResponse.Cancel, EPromptInstruction.CheckForDontAskAgain);
    }

    [Fact]
    public void SavesTheRememberedAnswersAndReadsThemBack()
    {
        PromptManager manager = Instance();
        Assert.Equal("InventorVault", manager.Category);
        PromptItem item = Item("CheckInDrawing");
        manager.RegisterPromptItem(item);
        item.UserResponse = EPromptResponse.No;

        manager.SavePromptItems();

        string[] files = Directory.GetFiles(Path.Combine(m_dir, "Connectivity"), "*.xml");
        Assert.Single(files);
        Assert.Contains("Name=\"CheckInDrawing\" Value=\"No\"", File.ReadAllText(files[0]));
        GlobalPreferences saved = new GlobalPreferences();
        saved.Load();
        Assert.Equal("No", saved.Get("InventorVault", "CheckInDrawing", ""));

        // A stored answer that is no answer leaves the prompt asking again.
        CommonApp.GlobalPreferences.Set("InventorVault", "Rename", "Maybe");
        PromptItem rename = Item("Rename");
        manager.RegisterPromptItem(rename);
        Assert.Equal(EPromptResponse.None, rename.UserResponse);
        Assert.Same(manager, Instance());
    }
}
