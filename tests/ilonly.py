#!/usr/bin/env python3
# Usage: ilonly.py SRC DST - copy a .NET assembly, stripping its ReadyToRun native code.
# The WindowsDesktop runtime package ships WPF assemblies precompiled (ReadyToRun) for
# Windows; the Linux runtime refuses to load them (BadImageFormatException). Marking the
# CLR header ILONLY, dropping its ManagedNativeHeader and clearing the native PE data
# directories leaves a plain IL assembly that loads anywhere (the JIT compiles the IL).
import struct, sys

src, dst = sys.argv[1], sys.argv[2]
b = bytearray(open(src, 'rb').read())
pe = struct.unpack_from('<I', b, 0x3C)[0]
assert b[pe:pe + 4] == b'PE\0\0', 'not a PE file'
nsec, optsize = struct.unpack_from('<H12xH', b, pe + 6)
opt = pe + 24
magic = struct.unpack_from('<H', b, opt)[0]
dirs = opt + {0x10B: 96, 0x20B: 112}[magic]           # PE32 / PE32+
ndirs = struct.unpack_from('<I', b, dirs - 4)[0]
secs = opt + optsize

def rva_to_off(rva):
    for s in range(secs, secs + 40 * nsec, 40):
        vsize, va, rawsize, raw = struct.unpack_from('<4I', b, s + 8)
        if va <= rva < va + max(vsize, rawsize):
            return rva - va + raw
    raise ValueError('RVA %#x not in any section' % rva)

cor = rva_to_off(struct.unpack_from('<I', b, dirs + 14 * 8)[0])  # CLR header
flags = struct.unpack_from('<I', b, cor + 16)[0]
struct.pack_into('<I', b, cor + 16, flags | 1)           # COMIMAGE_FLAGS_ILONLY
b[cor + 64:cor + 72] = bytes(8)                          # ManagedNativeHeader (R2R)
# Clear export, import, exception, base reloc, TLS, load config, IAT, delay import; but
# a PE32 IL-only DLL must keep its mscoree import, reloc and IAT or the loader rejects it.
for d in (0, 3, 9, 10, 13) if magic == 0x10B else (0, 1, 3, 5, 9, 10, 12, 13):
    if d < ndirs:
        b[dirs + 8 * d:dirs + 8 * d + 8] = bytes(8)
open(dst, 'wb').write(b)
