# One command builds everything and runs all tests: make test
# One command starts the desktop program:           make run
XUNIT   = $(HOME)/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
DOTNET  = dotnet build -nologo -v q -clp:NoSummary
TESTS   = 001_Dallerex/tests/bin/Debug/net48/Dallerex.Tests.dll
XVFB    = $(shell [ -n "$$DISPLAY" ] || echo xvfb-run -a)
DSSCE   = stubs/dssce/libdssce.so
# every output folder that loads Dallerex.dll gets the dssce stand-in beside it
DSSCE_TO = 001_Dallerex/src/bin/Debug/net48 001_Dallerex/tests/bin/Debug/net48 \
           002_BillQuickCE2008/src/bin/Debug/net48 002_BillQuickCE2008/tests/bin/Debug/net48

.PHONY: build test run
build: $(DSSCE)
	$(DOTNET) 001_Dallerex/tests/Dallerex.Tests.csproj
	for d in $(DSSCE_TO); do if [ -d $$d ]; then cp $(DSSCE) $$d/; fi; done

test: build
	rm -f TestResults.xml
	MONO_IOMAP=all $(XVFB) mono --debug $(XUNIT) $(TESTS) -noshadow -nologo -xml TestResults.xml

$(DSSCE): $(wildcard stubs/dssce/*.c stubs/dssce/*.h)
	gcc -O2 -Wall -shared -fPIC -o $@ $(filter %.c,$^) -lsqlite3 -lpthread -lm

run:
	@echo "The desktop program does not build yet."
