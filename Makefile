# make test: builds the stand-ins, the program, its C# library and the tests, then runs the tests.
# make start: builds the stand-ins and the program, then starts it (it needs a display).
STUBS := $(CURDIR)/stubs/bin
APP := src/bin/Debug/net48/App.exe
TESTS := tests/bin/Debug/net48
RUN := LD_LIBRARY_PATH=$(STUBS)

.PHONY: stubs test start

stubs:
	mkdir -p $(STUBS)
	gcc -shared -fPIC -o $(STUBS)/libkernel32.so stubs/kernel32.c -ldl
	gcc -shared -fPIC -o $(STUBS)/TorviliaApi.dll stubs/TorviliaApi.c $$(pkg-config --cflags --libs libxml-2.0)

test: stubs
	dotnet build src/CSharp/EvvoVan.CSharp.csproj
	dotnet build tests/Tests.vbproj
	HOME=$$(mktemp -d) $(RUN) timeout 900 xvfb-run -a mono $(TESTS)/xunit.console.exe $(TESTS)/Tests.dll -parallel none

start: stubs
	dotnet build src/App.vbproj
	$(RUN) mono $(APP)
