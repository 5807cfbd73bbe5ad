/*
 * Identifies the volume and physical disk behind a drive letter through Win32 device I/O, and
 * controls that disk's device node through SetupAPI and the Configuration Manager. Open turns the
 * root into a volume name and the volume into a disk number, then checks a storage property on the
 * physical drive before it builds the record. The other instance methods work from the stored
 * DiskNumber. Eject maps that number to a device node, climbs to a removable ancestor and
 * re-checks the drive before the request. StorageId yields a USBSTOR instance ID, which Disabled
 * and SetDisabled use later, even when no volume is mounted.
 */
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Text;
using Microsoft.Win32.SafeHandles;
namespace UsbBackup;
/// <summary>
/// Instances are built by Open only after the USB check passes; Volume is the mount-point volume
/// name, used later to notice a swapped drive.
/// </summary>
internal sealed record UsbDevice(string Root, string Volume, uint DiskNumber) {
/// <summary>
/// Trailing colons and backslashes are stripped before the single-letter test, so " e:\ " becomes
/// "E:\" while "EF" or "1:" throw.
/// </summary>
public static string DriveRoot(string input) { var root = input.Trim().TrimEnd('\\', ':').ToUpperInvariant(); if (root.Length != 1 || !char.IsAsciiLetter(root[0])) throw new ArgumentException("盘符格式不正确，例如 E 或 E:。"); return root + ":\\"; }
/// <summary>
/// Returns null, not an exception, when the root has no mounted volume, so Open can report the
/// drive as not ready.
/// </summary>
public static string? MountedVolume(string root) { var text = new StringBuilder(100); return GetVolumeNameForVolumeMountPointW(root, text, text.Capacity) ? text.ToString() : null; }
/// <summary>
/// With expected set, a different volume name at the same letter stops the call, which guards
/// against another stick plugged in under the letter. The 4096-byte reply must be at least 32 bytes
/// long and hold 7 at byte offset 28; anything else is refused as not a USB disk.
/// </summary>
public static UsbDevice Open(string root, string? expected = null) { var volume = MountedVolume(root) ?? throw new IOException(root + " 未就绪，请插入 U 盘。"); if (expected is not null && !string.Equals(volume, expected, StringComparison.OrdinalIgnoreCase)) throw new IOException(root + " 不是设置时的 U 盘，已停止。更换 U 盘后请重新设置。"); var number = VolumeDiskNumber(volume); using var disk = OpenDevice($@"\\.\PhysicalDrive{number}"); if (disk.IsInvalid) throw new Win32Exception(); var output = new byte[4096]; if (!DeviceIoControl(disk, 0x2D1400, new byte[12], 12, output, output.Length, out var returned, nint.Zero)) throw new Win32Exception(); if (returned < 32 || BitConverter.ToUInt32(output, 28) != 7) throw new IOException(root + " 不是可识别的 USB 磁盘，拒绝操作。"); return new(root, volume, number); }
/// <summary>
/// The trailing backslash is removed because the volume name is opened as a device, not as a
/// directory.
/// </summary>
internal static uint VolumeDiskNumber(string volume) { using var handle = OpenDevice(volume.TrimEnd('\\')); if (handle.IsInvalid) throw new Win32Exception(); var number = DiskId(handle) ?? throw new IOException("无法确认卷 " + volume + " 的物理磁盘号。"); return number; }
/// <summary>
/// The final path is expected in "\\?\Volume{...}" form; the text up to the closing brace is the
/// volume, whose disk number is compared with this drive's. A length equal to or above the buffer
/// capacity means truncation and is treated as failure.
/// </summary>
public void CheckSeparateDisk(string path) { using var handle = OpenDevice(path, 0x02000000); if (handle.IsInvalid) throw new Win32Exception(); var text = new StringBuilder(32768); var length = GetFinalPathNameByHandleW(handle, text, text.Capacity, 1); if (length == 0 || length >= (uint)text.Capacity) throw new IOException("无法确认本地目录所在磁盘：" + path); var end = text.ToString().IndexOf('}'); if (!text.ToString().StartsWith(@"\\?\Volume{", StringComparison.OrdinalIgnoreCase) || end < 0) throw new IOException("无法确定目录的卷：" + path); if (DiskNumber == VolumeDiskNumber(text.ToString()[..(end + 1)])) throw new IOException("目录与目标 U 盘位于同一物理磁盘：" + path + "。请改用电脑本地目录。"); }
/// <summary>
/// The device node is resolved first, then Open runs again with the saved volume, so a drive
/// swapped or renumbered meanwhile throws before any eject request. On refusal, the veto value and
/// reason text go into the message.
/// </summary>
public void Eject() { var node = RemovableNode(FindDiskNode(DiskNumber)); if (Open(Root, Volume).DiskNumber != DiskNumber) throw new IOException("磁盘已发生变化，取消弹出。"); var reason = new StringBuilder(512); var status = CM_Request_Device_EjectW(node, out var veto, reason, reason.Capacity, 0); if (status != 0) throw new IOException($"Windows 拒绝弹出（状态 0x{status:X}，原因 {veto} {reason}）。" + "请关闭占用 U 盘的文件或窗口后，使用系统的“安全删除硬件”。"); }
/// <summary>
/// Only a disk node whose instance ID begins with USBSTOR\Disk is accepted.
/// </summary>
internal string StorageId() { var node = FindDiskNode(DiskNumber); var id = new StringBuilder(256); if (CM_Get_Device_IDW(node, id, id.Capacity, 0) != 0 || !id.ToString().StartsWith(@"USBSTOR\Disk", StringComparison.OrdinalIgnoreCase)) throw new IOException("定时模式仅支持独立 USBSTOR 磁盘，不支持此设备。"); return id.ToString(); }
/// <summary>
/// Returns null when the locate call reports status 13, which SetDisabled treats as not connected;
/// otherwise true exactly when the node's problem code is 22. The node handle is passed out for the
/// caller.
/// </summary>
internal static bool? Disabled(string id, out uint node) { if (!id.StartsWith(@"USBSTOR\Disk", StringComparison.OrdinalIgnoreCase)) throw new IOException("无效的 USB 存储设备标识。"); var status = CM_Locate_DevNodeW(out node, id, 0); if (status == 13) return null; if (status != 0 || CM_Get_DevNode_Status(out _, out var problem, node, 0) != 0) throw new IOException("无法读取 U 盘设备状态。"); return problem == 22; }
/// <summary>
/// Does nothing when the device is already in the requested state, so repeated calls are harmless.
/// </summary>
internal static void SetDisabled(string id, bool disable) { var state = Disabled(id, out var node) ?? throw new IOException("绑定的 USB 磁盘未连接。"); if (state == disable) return; var result = disable ? CM_Disable_DevNode(node, 0) : CM_Enable_DevNode(node, 0); if (result != 0) throw new IOException($"Windows {(disable ? "禁用" : "启用")}设备失败：0x{result:X}。"); }
/// <summary>
/// Enumerates every interface of the GUID held in disk, opens each interface path and returns the
/// node whose disk number matches. The first detail call only reports the required size; sizes
/// under 8 are skipped. The size field written into the buffer is 8 in 64-bit and 6 in 32-bit
/// processes, and the path starts at byte 4.
/// </summary>
internal static uint FindDiskNode(uint diskNumber) { var disk = new Guid("53f56307-b6bf-11d0-94f2-00a0c91efb8b"); var set = SetupDiGetClassDevsW(ref disk, null, nint.Zero, 2 | 0x10); if (set == new nint(-1)) throw new Win32Exception(); try { var data = new DeviceInfo { Size = Marshal.SizeOf<DeviceInfo>() }; for (uint index = 0; SetupDiEnumDeviceInterfaces(set, nint.Zero, ref disk, index, ref data); index++) { SetupDiGetDeviceInterfaceDetailW(set, ref data, nint.Zero, 0, out var size, nint.Zero); if (size < 8) continue; var detail = Marshal.AllocHGlobal(size); try { Marshal.WriteInt32(detail, nint.Size == 8 ? 8 : 6); var info = new DeviceInfo { Size = Marshal.SizeOf<DeviceInfo>() }; if (!GetDetail(set, ref data, detail, size, out _, ref info)) continue; using var handle = OpenDevice(Marshal.PtrToStringUni(detail + 4)!); if (!handle.IsInvalid && DiskId(handle) == diskNumber) return info.Value; } finally { Marshal.FreeHGlobal(detail); } } } finally { SetupDiDestroyDeviceInfoList(set); } throw new IOException("未找到与该卷匹配的物理磁盘，未弹出。"); }
/// <summary>
/// Climbs at most 8 levels from the disk node and remembers the lowest node whose status has bit
/// 0x00004000 set. The climb ends at the first ID starting with USB\; only a USB\VID_ ID with a
/// remembered node succeeds, so a flag found only above that point never counts.
/// </summary>
private static uint RemovableNode(uint node) { var id = new StringBuilder(256); uint? removable = null; for (var depth = 0; depth < 8; depth++) { if (CM_Get_Device_IDW(node, id, id.Capacity, 0) != 0) break; if (CM_Get_DevNode_Status(out var status, out _, node, 0) == 0 && (status & 0x00004000) != 0) removable ??= node; var text = id.ToString(); if (text.StartsWith(@"USB\", StringComparison.OrdinalIgnoreCase)) return text.StartsWith(@"USB\VID_", StringComparison.OrdinalIgnoreCase) && removable is uint windowsEject ? windowsEject : throw new IOException("Windows 未将此 USB 设备标为可移除设备，未弹出。"); if (CM_Get_Parent(out var parent, node, 0) != 0) break; node = parent; } throw new IOException("Windows 未将此 USB 设备标为可移除设备，未弹出。"); }
/// <summary>
/// Used for volumes, physical drives, interface paths and directories alike; callers test IsInvalid
/// instead of catching.
/// </summary>
private static SafeFileHandle OpenDevice(string path, uint flags = 0) => CreateFileW(path, 0, 7, nint.Zero, 3, flags, nint.Zero);
/// <summary>
/// Yields null unless the 12-byte reply is complete, starts with 7 and carries a number other than
/// uint.MaxValue.
/// </summary>
private static uint? DiskId(SafeFileHandle handle) { var output = new byte[12]; return DeviceIoControl(handle, 0x2D1080, null, 0, output, output.Length, out var returned, nint.Zero) && returned >= 12 && BitConverter.ToUInt32(output) == 7 && BitConverter.ToUInt32(output, 4) is var number && number != uint.MaxValue ? number : null; }
/// <summary>
/// One layout serves both the interface entry and the device entry, since both hold a size, a GUID,
/// a 32-bit value and a pointer.
/// </summary>
private struct DeviceInfo { public int Size; public Guid Class; public uint Value; public nint Reserved; }
[DllImport("cfgmgr32.dll", CharSet = CharSet.Unicode)] private static extern uint CM_Locate_DevNodeW(out uint node, string id, uint flags);
[DllImport("cfgmgr32.dll")] private static extern uint CM_Enable_DevNode(uint node, uint flags);
[DllImport("cfgmgr32.dll")] private static extern uint CM_Disable_DevNode(uint node, uint flags);
[DllImport("kernel32.dll", CharSet = CharSet.Unicode)] private static extern bool GetVolumeNameForVolumeMountPointW(string root, StringBuilder name, int length);
[DllImport("kernel32.dll", CharSet = CharSet.Unicode, SetLastError = true)] private static extern SafeFileHandle CreateFileW(string path, uint access, uint share, nint security, uint creation, uint flags, nint template);
[DllImport("kernel32.dll", CharSet = CharSet.Unicode)] private static extern uint GetFinalPathNameByHandleW(SafeFileHandle handle, StringBuilder path, int length, uint flags);
[DllImport("kernel32.dll", SetLastError = true)] private static extern bool DeviceIoControl(SafeFileHandle handle, uint code, byte[]? input, int inputSize, [Out] byte[]? output, int outputSize, out int returned, nint overlapped);
[DllImport("setupapi.dll", CharSet = CharSet.Unicode, SetLastError = true)] private static extern nint SetupDiGetClassDevsW(ref Guid type, string? enumerator, nint window, uint flags);
[DllImport("setupapi.dll")] private static extern bool SetupDiEnumDeviceInterfaces(nint set, nint info, ref Guid type, uint index, ref DeviceInfo entry);
[DllImport("setupapi.dll")] private static extern bool SetupDiGetDeviceInterfaceDetailW(nint set, ref DeviceInfo entry, nint data, int size, out int required, nint info);
/// <summary>
/// A second binding of the same entry point, taking the device entry by reference so its node can
/// be read back.
/// </summary>
[DllImport("setupapi.dll", EntryPoint = "SetupDiGetDeviceInterfaceDetailW", ExactSpelling = true)] private static extern bool GetDetail(nint set, ref DeviceInfo entry, nint data, int size, out int required, ref DeviceInfo info);
[DllImport("setupapi.dll")] private static extern bool SetupDiDestroyDeviceInfoList(nint set);
[DllImport("cfgmgr32.dll", CharSet = CharSet.Unicode)] private static extern uint CM_Get_Device_IDW(uint node, StringBuilder name, int length, uint flags);
[DllImport("cfgmgr32.dll")] private static extern uint CM_Get_DevNode_Status(out uint status, out uint problem, uint node, uint flags);
[DllImport("cfgmgr32.dll")] private static extern uint CM_Get_Parent(out uint parent, uint child, uint flags);
[DllImport("cfgmgr32.dll", CharSet = CharSet.Unicode)] private static extern uint CM_Request_Device_EjectW(uint node, out int veto, StringBuilder reason, int length, uint flags);
}
