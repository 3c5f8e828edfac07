# `make` builds the stand-ins in stubs/ and the program; `make test` also builds and runs the tests.
NUGET = $(shell dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
STUBS = stubs/libkernel32.so stubs/libuser32.so

all: $(STUBS)
	dotnet build src -c Release

stubs/libkernel32.so: stubs/kernel32.c
	gcc -shared -fPIC -Wall -o $@ $<

stubs/libuser32.so: stubs/user32.c
	gcc -shared -fPIC -Wall -o $@ $< -lX11

test: $(STUBS)
	dotnet build tests -c Release
	cd tests/bin/Release/net48 && MONO_IOMAP=all LD_LIBRARY_PATH=$(CURDIR)/stubs xvfb-run -a \
		mono $(NUGET)xunit.runner.console/2.9.3/tools/net472/xunit.console.exe Tests.dll -noshadow

.PHONY: all test
