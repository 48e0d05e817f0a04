// Stand-in for the test tool's type library as the Visual Studio integration (018) sees it: the
// COM interfaces and enumerations that its connector, adapter and editor use, declared in the
// namespace the code resolves them from. The test tool (a COM server) is not rebuilt; these are
// declarations only.
using System;
using System.Runtime.InteropServices;

namespace TestComplete.VSI
{
    /// <summary>
    /// Declares the COM enumerations and IDispatch interfaces through which the integration drives
    /// the test tool, with no code behind them. ITestCompleteCOMManager exposes the base manager
    /// and the integration. The base manager returns other objects as IUnknown, looked up by Guid
    /// or by string. The test integration manager gets and sets a test configuration whose tests
    /// form a tree through ChildCount and get_Child.
    /// </summary>
    public enum TaqRunMode { aqmNormal, rmSilent, rmHeadless }

    public enum AQ_MAINMANAGER_STATE { msInitializing, msActive, msClosing }

    public enum LicensedFeatureID { fiiTestComplete, fiiVSTSIntegration }

    [ComImport, Guid("3F6C0E2A-8B15-4D5C-9A77-6E0D2B4C1A01"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IaqProductInfo
    {
        string ProductDataFolder { get; }
    }

    [ComImport, Guid("3F6C0E2A-8B15-4D5C-9A77-6E0D2B4C1A02"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IaqBaseManager
    {
        [return: MarshalAs(UnmanagedType.IUnknown)]
        object get_Managers(Guid id);
        [return: MarshalAs(UnmanagedType.IUnknown)]
        object get_ManagersByString(string id);
        TaqRunMode RunMode { get; set; }
        AQ_MAINMANAGER_STATE State { get; }
        IaqProductInfo ProductInfo { get; }
    }

    [ComImport, Guid("3F6C0E2A-8B15-4D5C-9A77-6E0D2B4C1A03"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IaqLicensedFeature
    {
        void EndUsage();
    }

    [ComImport, Guid("82855A11-746C-455A-B398-A3D80A20BB37"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IaqLicenseManager
    {
        bool BeginFeatureUsage(uint featureId, string usage, ref IaqLicensedFeature feature);
    }

    [ComImport, Guid("3F6C0E2A-8B15-4D5C-9A77-6E0D2B4C1A04"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IaqUIShell
    {
        int MainWindowHandle { get; }
    }

    [ComImport, Guid("3F6C0E2A-8B15-4D5C-9A77-6E0D2B4C1A05"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ItcIntegration
    {
        void RunProjectSuite();
        bool IsRunning();
        void Stop();
    }

    [ComImport, Guid("3F6C0E2A-8B15-4D5C-9A77-6E0D2B4C1A06"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ItcIntegrationTest
    {
        string Name { get; }
        string Moniker { get; }
        string Description { get; }
        bool Enabled { get; set; }
        int ChildCount { get; }
        ItcIntegrationTest get_Child(int index);
    }

    [ComImport, Guid("3F6C0E2A-8B15-4D5C-9A77-6E0D2B4C1A07"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ItcTestIntegrationConfig
    {
        string GetConfigHash();
        int GetTestCount();
        ItcIntegrationTest GetTest(int index);
        ItcIntegrationTest GetTestByMoniker(string moniker);
    }

    [ComImport, Guid("3F6C0E2A-8B15-4D5C-9A77-6E0D2B4C1A08"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ItcTestIntegrationManager
    {
        ItcTestIntegrationConfig GetTestConfig();
        void SetTestConfig(ItcTestIntegrationConfig config);
        void ExportLastResult(string exportAdapter, string fileName, bool overwrite);
        void GetLastLogDescription(ref string description, ref int errors, ref int warnings);
        void ExcludeOpenAppProcess(int processId);
        void IncrementUseCount();
        int DecrementUseCount();
    }

    [ComImport, Guid("24B6FA0B-0143-461a-9758-AEB9E9A9428B"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ItcProjectSuiteManager
    {
        bool Open(string fileName);
    }

    [ComImport, Guid("148F5A09-EB10-48f9-8229-44D9B6D62007"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ITestCompleteCOMManager
    {
        IaqBaseManager Manager { get; }
        ItcIntegration Integration { get; }
        bool Visible { get; set; }
        void Quit();
    }
}
