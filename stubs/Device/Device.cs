// Stand-in for the field devices (PLCs, DDCs, boards) that 010's drivers talk to; not part of the
// product. It answers Modbus RTU/TCP and the boards' own frame (eZ80, SelriVo serial, SelriVo over
// IP, Modulo: see 010 eZ80Protocol.cs) from its own memory: RAM, constant memory (EEPROM), flash,
// registers, coils and holding registers (discrete inputs mirror the coils, input registers the
// holding registers). What is written is what is read back. Constant memory lies in the RAM
// address space, as the eZ80's flash does: a RAM read where RAM was never written reads it. It listens on TCP and UDP, serves a
// serial line (one end of a socat pty pair), and can connect in to a reverse-TCP listener.
//   mono Device.exe [--tcp PORT] [--udp PORT] [--serial PATH] [--connect HOST:PORT]
//                   [--id TEXT] [--nodes 1,2] [--crcfault NODE] [--board KIND]
// RAM starts with the ID text at address 0 (the plants' ID request reads it). Nodes not listed are
// not answered; the --crcfault node is answered with a wrong CRC. Modbus tables hold 10000 items.
// A reset command (bit 1 of the command byte) restarts it: see Restart. --board plugs one expansion
// board of that kind into its bus: see Bus.
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace Stubs.Device
{
    public class Device
    {
        const int TableSize = 10000;
        readonly Dictionary<long, byte> m_ram = new Dictionary<long, byte>(), m_eeprom = new Dictionary<long, byte>(),
            m_flash = new Dictionary<long, byte>(), m_registers = new Dictionary<long, byte>();
        readonly bool[] m_coils = new bool[TableSize];
        readonly ushort[] m_holding = new ushort[TableSize];
        readonly List<IDisposable> m_open = new List<IDisposable>();
        volatile bool m_stop;

        public HashSet<int> Nodes = new HashSet<int> { 1 };
        public int CrcFaultNode = -1;

        public Device(string id)
        {
            byte[] b = Encoding.ASCII.GetBytes(id);
            for (int i = 0; i < b.Length; i++) m_ram[i] = b[i];
        }

        public static void Main(string[] args)
        {
            Device d = new Device(Arg(args, "--id") ?? "ABCD");
            if (Arg(args, "--nodes") != null) d.Nodes = new HashSet<int>(Arg(args, "--nodes").Split(',').Select(int.Parse));
            if (Arg(args, "--crcfault") != null) d.CrcFaultNode = int.Parse(Arg(args, "--crcfault"));
            if (Arg(args, "--board") != null) d.Plug(int.Parse(Arg(args, "--board")));
            if (Arg(args, "--tcp") != null) d.ListenTcp(int.Parse(Arg(args, "--tcp")));
            if (Arg(args, "--udp") != null) d.ListenUdp(int.Parse(Arg(args, "--udp")));
            if (Arg(args, "--serial") != null) d.OpenSerial(Arg(args, "--serial"));
            if (Arg(args, "--connect") != null)
            {
                string[] hp = Arg(args, "--connect").Split(':');
                d.Connect(hp[0], int.Parse(hp[1]));
            }
            Console.WriteLine("Device stand-in running; Enter stops it.");
            Console.ReadLine();
            d.Stop();
        }

        static string Arg(string[] args, string name)
        {
            int i = Array.IndexOf(args, name);
            return (i >= 0 && i + 1 < args.Length) ? args[i + 1] : null;
        }

        public void Stop()
        {
            m_stop = true;
            lock (m_open) foreach (IDisposable d in m_open) try { d.Dispose(); } catch { }
        }

        void Keep(IDisposable d) { lock (m_open) m_open.Add(d); }

        static void Run(ThreadStart t) { new Thread(t) { IsBackground = true }.Start(); }

        // ---- transports ----

        public void ListenTcp(int port)
        {
            TcpListener l = new TcpListener(IPAddress.Loopback, port);
            l.Start();
            Keep(new Disposer(l.Stop));
            Run(() => { while (!m_stop) { try { Socket s = l.AcceptSocket(); Keep(s); Run(() => ServeStream(s)); } catch { return; } } });
        }

        public void Connect(string host, int port)
        {
            TcpClient c = new TcpClient();
            c.Connect(host, port);
            Keep(c);
            Run(() => ServeStream(c.Client));
        }

        void ServeStream(Socket s)
        {
            Serve(b => s.Receive(b), (b) => s.Send(b), false);
        }

        public void ListenUdp(int port)
        {
            UdpClient u = new UdpClient(new IPEndPoint(IPAddress.Loopback, port));
            Keep(u);
            Run(() =>
            {
                while (!m_stop)
                {
                    try
                    {
                        IPEndPoint from = new IPEndPoint(IPAddress.Any, 0);
                        byte[] f = u.Receive(ref from);
                        int used;
                        byte[] r = Parse(f, f.Length, false, out used);
                        if (r != null) u.Send(r, r.Length, from);
                    }
                    catch { if (m_stop) return; }
                }
            });
        }

        public void OpenSerial(string path)
        {
            SerialPort p = new SerialPort(path, 9600, Parity.None, 8, StopBits.One);
            p.ReadTimeout = 100;
            p.Open();
            Keep(p);
            Run(() => Serve(b => { try { return p.Read(b, 0, b.Length); } catch (TimeoutException) { return -1; } }, b => p.Write(b, 0, b.Length), true));
        }

        /// <summary>Collects bytes until they make a frame, answers it; a 300 ms pause drops a partial frame.</summary>
        void Serve(Func<byte[], int> receive, Action<byte[]> send, bool serial)
        {
            byte[] buf = new byte[2048], chunk = new byte[512];
            int len = 0;
            DateTime last = DateTime.Now;
            while (!m_stop)
            {
                int n;
                try { n = receive(chunk); } catch { return; }
                if (n == 0) return;
                if (n < 0) continue;
                if ((DateTime.Now - last).TotalMilliseconds > 300 || len + n > buf.Length) len = 0;
                last = DateTime.Now;
                Array.Copy(chunk, 0, buf, len, n);
                len += n;
                int used;
                byte[] reply = Parse(buf, len, serial, out used);
                if (used > 0)
                {
                    Array.Copy(buf, used, buf, 0, len - used);
                    len -= used;
                    if (reply != null) try { send(reply); } catch { return; }
                }
            }
        }

        /// <summary>A whole frame at the start of buf: an RTU-style one with a right CRC, or one after an IP header.</summary>
        byte[] Parse(byte[] buf, int len, bool serial, out int used)
        {
            used = 0;
            int need = RtuLength(buf, 0, len);
            if (need > 0 && len >= need && Crc(buf, need - 2) == (buf[need - 2] | buf[need - 1] << 8))
            {
                used = need;
                return Frame(buf, need, true);
            }
            if (!serial && len >= 6 && buf[2] == 0 && buf[3] == 0)
            {
                need = 6 + (buf[4] << 8 | buf[5]);
                if (len >= need) { used = need; return Frame(buf, need, false); }
                return null;
            }
            if (need > 0 && len >= need) used = len;
            return null;
        }

        /// <summary>Frame length (node to CRC) of a request whose node is at buf[o], 0 while unknown.</summary>
        static int RtuLength(byte[] b, int o, int len)
        {
            if (len - o < 2) return 0;
            int a = ArgsLength(b, o + 1, len);
            return a < 0 ? 0 : 2 + a + 2;
        }

        static int ArgsLength(byte[] b, int o, int len)
        {
            Func<int, int> at = i => (len > o + i) ? b[o + i] : -1;
            switch (b[o])
            {
                case 1: case 2: case 3: case 4: case 5: case 6: return 4;
                case 15: case 16: return at(5) < 0 ? -1 : 5 + at(5);
                case 22: return 6;
                case 0x64: return at(1) < 0 ? -1 : 1 + 4 * at(1);
                case 0x65: return 4;
                case 0x67: case 0x68: case 0x6A: case 0x6D: return 5;
                case 0x6B: return 3;
                case 0x66: return at(4) < 0 ? -1 : 4 + at(4);
                case 0x69: case 0x6E: return at(5) < 0 ? -1 : 5 + at(5);
                case 0x6C: return at(3) < 0 ? -1 : 3 + at(3);
            }
            return -1;
        }

        /// <summary>Answers one frame: serial (node ... CRC) or IP (6-byte header, node ...); null = no answer.</summary>
        byte[] Frame(byte[] f, int len, bool serial)
        {
            int h = serial ? 0 : 6;
            if (len < h + 2 || !Nodes.Contains(f[h])) return null;
            byte[] pdu;
            lock (this) pdu = Answer(f, h + 1, len - h - 1 - (serial ? 2 : 0));
            byte[] r = new byte[h + 1 + pdu.Length + (serial ? 2 : 0)];
            Array.Copy(f, r, h + 1);
            Array.Copy(pdu, 0, r, h + 1, pdu.Length);
            if (serial)
            {
                int crc = Crc(r, r.Length - 2) ^ (f[0] == CrcFaultNode ? 0x5A5A : 0);
                r[r.Length - 2] = (byte)crc; r[r.Length - 1] = (byte)(crc >> 8);
            }
            else
            {
                r[4] = (byte)((r.Length - 6) >> 8); r[5] = (byte)(r.Length - 6);
            }
            return r;
        }

        public static int Crc(byte[] b, int len)
        {
            int crc = 0xFFFF;
            for (int i = 0; i < len; i++)
            {
                crc ^= b[i];
                for (int k = 0; k < 8; k++) crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xA001 : crc >> 1;
            }
            return crc;
        }

        // ---- memory and functions ----

        static int U16(byte[] f, int o) { return f[o] << 8 | f[o + 1]; }
        static long Addr(byte[] f, int o, int n) { long a = 0; for (int i = 0; i < n; i++) a = a << 8 | f[o + i]; return a; }

        static long Mapped(long a) { return (a & 0x80000000) != 0 ? a & 0x8000FFFF : a; }

        static byte[] Get(Dictionary<long, byte> m, long a, int n, byte empty)
        {
            byte[] r = new byte[n];
            for (int i = 0; i < n; i++) { byte v; r[i] = m.TryGetValue(a + i, out v) ? v : empty; }
            return r;
        }

        byte[] Mem(long a, int n)
        {
            byte[] r = new byte[n];
            for (int i = 0; i < n; i++) { byte v; r[i] = m_ram.TryGetValue(a + i, out v) || m_eeprom.TryGetValue(a + i, out v) ? v : (byte)0; }
            return r;
        }

        static void Set(Dictionary<long, byte> m, long a, byte[] f, int o, int n)
        {
            for (int i = 0; i < n; i++) m[a + i] = f[o + i];
        }

        static byte[] Data(byte fc, byte[] d)
        {
            byte[] r = new byte[2 + d.Length];
            r[0] = fc; r[1] = (byte)d.Length;
            d.CopyTo(r, 2);
            return r;
        }

        static byte[] Error(byte fc, byte code) { return new byte[] { (byte)(fc | 0x80), code }; }

        // A controller's reset command is bit 1 of its command byte; once restarted it clears the bit
        // and counts the restart in the first backup diagnostic byte (what the program reads back).
        const long CommandAddress = 195580, RestartsAddress = 720896;
        const long BoardResetAddress = 0xFF0013, BoardCommandAddress = 0xFFFE00, MLBoardResetAddress = 310;

        void Restart()
        {
            m_ram[CommandAddress] &= unchecked((byte)~2);
            m_ram[RestartsAddress] = (byte)(Get(m_ram, RestartsAddress, 1, 0)[0] + 1);
        }

        /// <summary>The reply PDU (function and what follows) to the request PDU at f[o].</summary>
        byte[] Answer(byte[] f, int o, int n)
        {
            byte fc = f[o];
            byte[] echo = new byte[Math.Min(n, 5)];
            Array.Copy(f, o, echo, 0, echo.Length);
            if (fc >= 1 && fc <= 22)
            {
                int a = U16(f, o + 1), q = U16(f, o + 3);
                int count = (fc == 5 || fc == 6 || fc == 22) ? 1 : q;
                if (fc != 1 && fc != 2 && fc != 3 && fc != 4 && fc != 5 && fc != 6 && fc != 15 && fc != 16 && fc != 22) return Error(fc, 1);
                if (a + count > TableSize || count < 1) return Error(fc, 2);
                switch (fc)
                {
                    case 1: case 2:
                        byte[] bits = new byte[(q + 7) / 8];
                        for (int i = 0; i < q; i++) if (m_coils[a + i]) bits[i / 8] |= (byte)(1 << (i % 8));
                        return Data(fc, bits);
                    case 3: case 4:
                        byte[] regs = new byte[q * 2];
                        for (int i = 0; i < q; i++) { regs[2 * i] = (byte)(m_holding[a + i] >> 8); regs[2 * i + 1] = (byte)m_holding[a + i]; }
                        return Data(fc, regs);
                    case 5: m_coils[a] = q == 0xFF00; return echo;
                    case 6: m_holding[a] = (ushort)q; return echo;
                    case 15: for (int i = 0; i < q; i++) m_coils[a + i] = (f[o + 6 + i / 8] & (1 << (i % 8))) != 0; return echo;
                    case 16: for (int i = 0; i < q; i++) m_holding[a + i] = (ushort)U16(f, o + 6 + 2 * i); return echo;
                    case 22:
                        int and = q, or = U16(f, o + 5);
                        m_holding[a] = (ushort)((m_holding[a] & and) | (or & ~and));
                        byte[] r22 = new byte[7]; Array.Copy(f, o, r22, 0, 7); return r22;
                }
            }
            switch (fc)
            {
                case 0x64:
                    List<byte> all = new List<byte>();
                    for (int i = 0; i < f[o + 1]; i++) all.AddRange(Mem(Addr(f, o + 2 + 4 * i, 3), f[o + 5 + 4 * i]));
                    return Data(fc, all.ToArray());
                case 0x65: return Data(fc, Mem(Addr(f, o + 1, 3), f[o + 4]));
                case 0x66:
                    Set(m_ram, Addr(f, o + 1, 3), f, o + 5, f[o + 4]);
                    if (Addr(f, o + 1, 3) <= BusStart && BusStart < Addr(f, o + 1, 3) + f[o + 4]) Bus();
                    // A board restarts on its reset command: a compact one (0xA5 at its reset register) answers
                    // 0x5A there once up, a stand-alone one (0x25 at its command byte) counts the restart.
                    if (Get(m_ram, BoardResetAddress, 1, 0)[0] == 0xA5) m_ram[BoardResetAddress] = 0x5A;
                    // A stand-alone ML board restarts on 0xA5 at offset 310 and clears it once up.
                    if (Get(m_ram, MLBoardResetAddress, 1, 0)[0] == 0xA5) m_ram[MLBoardResetAddress] = 0;
                    if (Get(m_ram, BoardCommandAddress, 1, 0)[0] == 0x25) { m_ram[BoardCommandAddress] = 0; m_ram[BoardCommandAddress + 0x100] = (byte)(Get(m_ram, BoardCommandAddress + 0x100, 1, 0)[0] + 1); }
                    return Data(fc, new byte[0]);
                case 0x67:
                    long ba = Addr(f, o + 1, 3);
                    byte old = Get(m_ram, ba, 1, 0)[0], mask = (byte)(1 << (f[o + 4] & 7));
                    m_ram[ba] = (byte)(f[o + 5] != 0 ? old | mask : old & ~mask);
                    if (ba == CommandAddress && (m_ram[ba] & 2) != 0) Restart();
                    return Data(fc, new byte[0]);
                // A board's mapped EEPROM (the address flagged in its top byte) is 64 KB: the board takes the low 16
                // bits (006 writes its configuration at 0x8000xxxx and reads it at 0x80FFxxxx).
                case 0x68: return Data(fc, Get(m_eeprom, Mapped(Addr(f, o + 1, 4)), f[o + 5], 0xFF));
                case 0x69: Set(m_eeprom, Mapped(Addr(f, o + 1, 4)), f, o + 6, f[o + 5]); return Data(fc, new byte[0]);
                case 0x6A:
                    for (long i = Addr(f, o + 1, 4) * 1024; i < (Addr(f, o + 1, 4) + f[o + 5]) * 1024; i++) m_eeprom.Remove(i);
                    return Data(fc, new byte[0]);
                case 0x6B: return Data(fc, Get(m_registers, f[o + 1] * 256 + f[o + 2], f[o + 3], 0));
                case 0x6C: Set(m_registers, f[o + 1] * 256 + f[o + 2], f, o + 4, f[o + 3]); return Data(fc, new byte[0]);
                case 0x6D: return Data(fc, Get(m_flash, Addr(f, o + 1, 4), f[o + 5], 0xFF));
                case 0x6E: Set(m_flash, Addr(f, o + 1, 4), f, o + 6, f[o + 5]); return Data(fc, new byte[0]);
            }
            return Error(fc, 1);
        }

        // ---- expansion bus ----
        // The controller relays I2C transfers to its expansion boards (Channel's *SSByCPU): once
        // bit 3 of 0xFF000B enables it (PrepareDDCCompactForBypass), a start written at 0xFF010F
        // (0x26 write, 0x22 read) runs the transfer that the block at 0xFF000D describes (address
        // byte, register, offset, -, length), the data at 0xFF1110; an acknowledged one leaves 0xC2
        // at 0xFF0011. The one board plugged has a kind (a SmartBoard class's BoardID) and answers
        // the broadcast address 0 and, once configured, its own: a configuration (register 0x1F:
        // byte 1 flags the boards listed, then a slot and a kind each) gives it the slot listed for
        // its kind, taken up at its reset (0xA5 at register 0x13). Registers hold what is written,
        // register 12 its kind; a read returns the register and offset requested at register 0x0F.
        const long BusStart = 0xFF010F, BusBlock = 0xFF000D, BusData = 0xFF1110;
        int m_boardKind = -1, m_boardAddress, m_boardNext;
        readonly Dictionary<long, byte> m_board = new Dictionary<long, byte>();

        public void Plug(int kind) { m_boardKind = kind; m_board[12 * 256] = (byte)kind; }

        void Bus()
        {
            byte[] c = Get(m_ram, BusBlock, 5, 0);
            int n = c[4];
            if ((Get(m_ram, 0xFF000B, 1, 0)[0] & 8) == 0 || m_boardKind < 0 || (c[0] >> 1 != 0 && c[0] >> 1 != m_boardAddress)) return;
            if ((c[0] & 1) == 0)
            {
                byte[] d = Get(m_ram, BusData, Math.Max(n, 19), 0);
                Set(m_board, c[1] * 256 + c[2], d, 0, n);
                if (c[1] == 0x1F)
                    for (int k = 0; k < 8; k++) if ((d[1] >> k & 1) != 0 && d[4 + 2 * k] == m_boardKind) { m_boardNext = d[3 + 2 * k]; break; }
                if (c[1] == 0x13 && d[0] == 0xA5) m_boardAddress = m_boardNext;
            }
            else
            {
                byte[] q = Get(m_board, 0x0F * 256, 3, 0);
                Set(m_ram, BusData, Get(m_board, q[0] * 256 + q[2], n, 0), 0, n);
            }
            m_ram[0xFF0011] = 0xC2;
        }

        class Disposer : IDisposable
        {
            readonly Action m_a;
            public Disposer(Action a) { m_a = a; }
            public void Dispose() { m_a(); }
        }
    }
}
