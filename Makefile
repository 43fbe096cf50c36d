# One command builds everything and runs all tests: make test
# One command starts the desktop program:           make run
XUNIT   = $(HOME)/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
DOTNET  = dotnet build -nologo -v q -clp:NoSummary
TESTS   = 001_Dallerex/tests/bin/Debug/net48/Dallerex.Tests.dll
XVFB    = $(shell [ -n "$$DISPLAY" ] || echo xvfb-run -a)

.PHONY: build test run
build:
	$(DOTNET) 001_Dallerex/tests/Dallerex.Tests.csproj

test: build
	rm -f TestResults.xml
	MONO_IOMAP=all $(XVFB) mono --debug $(XUNIT) $(TESTS) -noshadow -nologo -xml TestResults.xml

run:
	@echo "The desktop program does not build yet."
