# Builds the native stand-ins and every program, and runs all the tests under Xvfb.
STUBS = stubs/lib/libuser32.so stubs/lib/libWINMM.DLL.so

build: $(STUBS)
	dotnet build stubs/NetworkNotepad/NetworkNotepad.vbproj
	dotnet build 001_DorveTro/src/App.vbproj

test: $(STUBS)
	MONO_IOMAP=all xvfb-run -a sh -c 'dotnet test 002_nnping/tests/NNPing.Tests.vbproj && dotnet test 001_DorveTro/tests/App.Tests.vbproj'

stubs/lib/libuser32.so: stubs/user32.c
	mkdir -p stubs/lib
	gcc -shared -fPIC -O2 -Wall -o $@ $< -lX11 -lpthread

stubs/lib/libWINMM.DLL.so: stubs/winmm.c
	mkdir -p stubs/lib
	gcc -shared -fPIC -O2 -Wall -o $@ $<

.PHONY: build test
